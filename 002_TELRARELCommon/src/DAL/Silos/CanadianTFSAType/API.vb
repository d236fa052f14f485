Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Linq
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity
Imports Microsoft.Data

Namespace DAL.Silos.CanadianTFSAType

  ''' <summary>
  ''' db access magic happens in here.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cacheable data is held in here.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' The cache name. This is used as the key in a dictionary of APIs.
    ''' </summary>
    Friend Property CacheName As String = "CanadianTFSAType"

    ''' <summary>
    ''' Returns whether a cache exists for the combination of paramters
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' This is True only when exactly one item has the ID; IDs are taken from Date.Now.Ticks.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#Region "Get"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Retrieves the CanadianTFSAType data.
    ''' </summary>
    Public Function [Get](Optional CanadianTFSATypeID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

      'Set up the cache item
      Dim ci = New CacheItem(CanadianTFSATypeID)

      'The cache item is specific to a specific stored proc and root.
      ci.ProcName = "usp_GetCanadianTFSAType"
      ci.RootName = "CanadianTFSAType"
      ci.RootDisplayName = "CanadianTFSAType"
      Dim CompositeUserName As String = Nothing

      'Re-set the timeout on every call
      LastActivityDateTime = Date.Now
      ' The Finally below runs HideDALHourGlass on every return path, including the early returns.
      Try

        'Row Security?
        If IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' With row security on, a call without WebUID runs no query and returns no data.
          ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return ci
        End If

        If WebUID.HasValue Then
          Dim r = DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not r.Success Then
            ci.Finalise(CompositeUserName, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ci
          Else
            ' Success is taken to mean at least one row; Rows(0) throws otherwise.
            CompositeUserName = r.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        'Clear the cache of obsolete items (ie exp date is older than now)
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'Is there a valid (ie not past its expiry date) cache item for these parameters?
        For Each citem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          'If there is a cached item that is the maximum number of rows, return it - we are displaying an incomplete subset of data - and we can return the incomplete data all the time.
          If citem.IsMaxRows Then
            ' A truncated item may lack rows for other IDs, so it is reused only when ExactMatch
            ' holds for the requested ID.
            If Not citem.CanadianTFSATypeID.ExactMatch(CanadianTFSATypeID) Then Continue For
            ci = citem
            GoTo ParamsFoundInCache
          End If

          'Otherwise if there is a cached item that satisfies the parameters and is not excluded by finer, more restrictive data contstraints than parameters - then we can return that item - providing it has not expired.
          If Not citem.CanadianTFSATypeID.HasValue OrElse citem.CanadianTFSATypeID.ExactMatch(CanadianTFSATypeID) Then
            ' A complete item cached without an ID holds every row, so it can serve any requested
            ' ID. ApplyLinq narrows it afterwards.
            ci = citem
            GoTo ParamsFoundInCache
          End If

        Next citem
ParamsFoundInCache:

        ' MasterData is still Nothing only when no cached item was chosen above.
        If ci.MasterData Is Nothing Then

          'Set the cache id and lifetime
          ci.CacheItemID = Date.Now.Ticks
          ' The same key is used for the timeout, expiry and row-limit lookups.
          ci.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCanadianTFSAType)
          ci.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCanadianTFSAType)
          ci.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCanadianTFSAType)

          'Run the stored proc and cache the resulting table if nothing has been retrieved from cache
          Dim conn As New Connection
          Dim sqlComm As SqlClient.SqlCommand
          Dim adptr As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks
          ' Parameters keeps its own list, separate from the one added to the command below.
          ci.Parameters = ci.SQLParameters

          Try
            ShowDALHourGlass?.Invoke()

            'Open the connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            'Sets up the command object
            sqlComm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}

            'Parameters
            sqlComm.Parameters.AddRange(ci.SQLParameters.ToArray)
            adptr.SelectCommand = sqlComm

            'Load the data
            dt.BeginLoadData()
            adptr.Fill(dt)
            dt.EndLoadData()

            'If the maximum number of rows have been returned, then restrict the rows to that number - which flags to the user that the data is not the full set.
            'This is done in a way that does not affect caching - bug fix to ensure that as many rows are caches as possible.
            Dim CurrentRows = dt.Rows.Count
            ' Rows beyond MaxRows are dropped in procedure order. For example, with MaxRows 500
            ' and 620 rows returned, the first 500 are kept and IsMaxRows is set.
            If CurrentRows > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
            End If
            ci.MasterData = dt

            'Add the item to the cache
            CacheItemList.Add(ci)
            ' Finalise runs after the item is already in the cache.
            ci.Finalise(CompositeUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException
            ' SQL errors and other errors are passed to Finalise in different argument slots.
            ci.Finalise(CompositeUserName, startTicks, Nothing, Nothing, ex, False)

          Catch ex As Exception
            ci.Finalise(CompositeUserName, startTicks, Nothing, ex, Nothing, False)

          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adptr.Dispose()

          End Try
          ' A failed fetch is returned unfiltered. An exception raised before Add leaves nothing
          ' cached.
          If Not ci.Success Then Return ci
        End If

        'Trigger max rows event handler (may be null)
        If ci.IsMaxRows Then HandleDALIsMaxRows?.Invoke(ci)

        'Apply linq filtering before returning
        Return ci.ApplyLinq(CanadianTFSATypeID)

      Finally
        HideDALHourGlass?.Invoke()
      End Try
    End Function

#End Region

  End Class

End Namespace
