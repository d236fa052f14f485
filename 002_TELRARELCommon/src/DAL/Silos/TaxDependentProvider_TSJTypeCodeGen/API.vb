Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.TaxDependentProvider_TSJTypeCodeGen
  ''' <summary>
  ''' Keeps one cache per instance, so separate API instances do not share fetched data.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>Initialise instance variables</summary>
    ''' <param name='appDbCredentials'>This expects a reference to an object with the database credentials (for dev this is defined in the  generated DAL/Static/appDbCredentials.vb file in your project, for live projects, this should be set up in Web.Config/Azure)</param>
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>A BlockingCollection of CacheItems that will contain all the data requested in recent history. It also has  features for automatically creating thread-safe objects whose sizes can be bounded; here it is created without a bound</summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)()

    ''' <summary>Is always set to match CodeGen table name</summary>
    Friend Property CacheName As String = "TaxDependentProvider_TSJTypeCodeGen"

    ''' <summary>Returns true if cache item exists</summary>
    ''' <param name="id"></param>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one item has this ID; two items sharing an ID also give False.
        Return (From i In CacheItemList Where i.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>A function to run the Stored Procedure or retrieve the required data from Cache, and return same Data Object that was pass in cleansed of redundant Child Records </summary>
    ''' <param name="IsActive">This must be provided - filter all records based on IsActive == this value (if the primary table has an IsActive field... the rules are the same for if the CustomWhereClause is provided)
    ''' </param>
    ''' <param name="TaxReturnID">You must provide a value for this parameter</param>
    Public Function [Get](
      Optional IsActive As Boolean = False,
      Optional TaxReturnID? As Integer = Nothing
    ) As CacheItem

      ' Creating the cache key
      Dim newCacheItem As New CacheItem(TaxReturnID)
      newCacheItem.ProcName = "usp_GetTaxDependentProvider_TSJTypeCodeGen"
      newCacheItem.RootName = "TaxDependentProvider_TSJTypeCodeGen"
      newCacheItem.RootDisplayName = "TaxDependentProvider_TSJTypeCodeGen"
      Dim strHiddenErrorMessage As String = Nothing
      ' Stamped on every call, cache hit or not, before any lookup.
      Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
      Try

        ' First we remove the items from the cache blockingCollection that have expired
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Once we have all items that have not yet expired, we will want to find the item wanted too see if we already have the data
        For Each item In From ci In CacheItemList Order By ci.ExpiryDateTime Descending
          ' Both branches match on TaxReturnID only. IsActive is not part of the key because
          ' ApplyLinq filters afterwards, so one fetch serves both values. The item with the
          ' latest expiry wins.
          If item.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              ' The cached item already has MasterData, so the database call below is skipped.
              newCacheItem = item
              Exit For
            End If
          Else
            If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              newCacheItem = item
              Exit For
            End If
          End If
        Next

        ' If we do not already have the data we need cached, then we will need to to run the select proc in the SQL Database
        If newCacheItem.MasterData Is Nothing Then
          ' Generate new cache item private data
          newCacheItem.CacheItemID = Date.Now.Ticks
          ' All three settings are looked up with the same key.
          newCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_TSJTypeCodeGen)
          newCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_TSJTypeCodeGen)
          newCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_TSJTypeCodeGen)
          Dim oConnection As New Framework.Connection
          With New SqlClient.SqlDataAdapter
            Dim oCmd As SqlClient.SqlCommand
            Dim dt As New DataTable
            Dim lStartTime As Long = Date.Now.Ticks
            newCacheItem.Parameters = newCacheItem.SQLParameters

            Try
              Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

              If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(oConnection.ConnectionError)
              End If

              oCmd = New SqlClient.SqlCommand With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
              ' SQLParameters builds a new list on each read, so these parameter objects are not
              ' the ones stored in Parameters; a SqlParameter may belong to only one command.
              oCmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

              .SelectCommand = oCmd
              dt.BeginLoadData()
              .Fill(dt)
              dt.EndLoadData()

              ' After running the proc we want to see if we got the maximum rows that the proc is designed to generate
              If dt.Rows.Count > newCacheItem.MaxRows Then
                newCacheItem.IsMaxRows = True
                dt = (From row In dt Take newCacheItem.MaxRows.Value).CopyToDataTable
              End If

              newCacheItem.MasterData = dt
              ' Only reached after a successful fill, so failed queries never enter the cache.
              CacheItemList.Add(newCacheItem)

              ' Because this is a build in API we want to record the total time it takes for this proc to execute
              newCacheItem.Finalise(strHiddenErrorMessage, lStartTime)
            Catch exSQL As SqlClient.SqlException
              ' Errors are recorded on the item rather than rethrown; callers check Success.
              newCacheItem.Finalise(strHiddenErrorMessage, lStartTime, , , exSQL)
            Catch exGeneral As Exception
              newCacheItem.Finalise(strHiddenErrorMessage, lStartTime, , exGeneral)
            Finally
              oConnection?.CloseConn()
              oConnection.Dispose()
              .Dispose()
            End Try
          End With

          ' A failed item is returned as is, without the IsActive filter.
          If Not newCacheItem.Success Then
            Return newCacheItem
          End If
        End If

        ' Now we have a valid Data object which is data complete for what is being requested, we want to do any linq filtering 
        '	(This will also provide some necessary data cloning so that on-going destructive linq filtering will not damage the cache copy)
        '	basically this is the cache data outlet; which makes calls of data to this endpoint in rapid succession thread safe
        If newCacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)

        ' Returns a new item holding its own table, so callers never receive the cached DataTable.
        Return newCacheItem.ApplyLinq(IsActive)
      Finally
        ' Runs on every call, including cache hits where the hourglass was never shown.
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
  End Class
End Namespace
