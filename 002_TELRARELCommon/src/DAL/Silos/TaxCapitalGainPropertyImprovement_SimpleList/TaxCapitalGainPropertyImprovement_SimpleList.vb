' Serves the improvement simple list rows from a per-instance in-memory cache, and runs the stored
' procedure only when no live cached result can cover the requested property and return IDs.
' API.Get checks row security and the web user first. It then drops expired cache entries and
' looks for a reusable entry, newest expiry first, before filling a new CacheItem from the
' database. Whichever entry is used, CacheItem.ApplyLinq returns a separate filtered copy holding
' only rows for the requested IDs and the client IDs the user may see. Cached tables are shared by
' every caller of the instance, so per-user security is applied only in that final copy.
Namespace DAL.Silos.TaxCapitalGainPropertyImprovement_SimpleList

  Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Cache shared by all Get calls on this instance; the default BlockingCollection is backed by
    ''' a ConcurrentQueue, so items taken and re-added cycle in FIFO order.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCapitalGainPropertyImprovement_SimpleList"

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Zero matches and duplicate IDs both yield False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional ByVal TaxCapitalGainPropertyID As Integer? = Nothing, Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As TELRAREL.Common.DAL.Silos.TaxCapitalGainPropertyImprovement_SimpleList.CacheItem
      ' WebUID is not stored on the item, so cached data is keyed only by the two IDs and is
      ' shared between users.
      Dim oCacheItem As New CacheItem(TaxCapitalGainPropertyID, TaxReturnID)
      oCacheItem.ProcName = "usp_GetTaxCapitalGainPropertyImprovement_SimpleList"
      oCacheItem.RootName = "TaxCapitalGainPropertyImprovement_SimpleList"
      oCacheItem.RootDisplayName = "TaxCapitalGainPropertyImprovement_SimpleList"
      Dim oldUserName As String = Nothing

      ' Stamped before any early return, so a refused call still counts as activity.
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Under row security, a call without a WebUID gets a finalised item with no data and never
        ' reaches the cache or the database.
        If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity Then
          If Not WebUID.HasValue Then
            oCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            Return oCacheItem
          End If
        End If

        If WebUID.HasValue Then
          Dim userCacheItem As TELRAREL.Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not userCacheItem.Success Then
            oCacheItem.Finalise(oldUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return oCacheItem
          Else
            ' A successful lookup is taken to have at least one row; the composite user name is
            ' passed to each later Finalise call.
            oldUserName = userCacheItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        ' The bound is read once, so each item present at the start is taken once and re-added
        ' only if unexpired; expired items are dropped.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated result cannot be narrowed reliably, so it is reused only for the exact
          ' same pair of IDs and otherwise skipped.
          If item.IsMaxRows Then
            If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) AndAlso TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              oCacheItem = item
              Exit For
            Else
              Continue For
            End If
          End If
          ' A cached item with a Nothing ID holds rows for every value of that ID, so it covers
          ' any request. Example: an item with property Nothing and return 5 serves a request for
          ' property 12 and return 5 when ExactMatch accepts 5 against 5, and ApplyLinq then keeps
          ' only the property 12 rows.
          If item.TaxCapitalGainPropertyID Is Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then
            If item.TaxReturnID Is Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              oCacheItem = item
              Exit For
            End If
          End If
        Next

        ' MasterData is still Nothing only when no cached item was chosen, so this is the database
        ' path.
        If oCacheItem.MasterData Is Nothing Then

          ' The tick count serves as the entry's ID, which CacheExists looks up.
          oCacheItem.CacheItemID = Date.Now.Ticks
          oCacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement_SimpleList)
          oCacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement_SimpleList)
          oCacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement_SimpleList)


          ' Provision - Start   ***************************************************************************************************

          Dim oConn As New TELRAREL.Common.DAL.Framework.Connection
          Dim oCMD As Microsoft.Data.SqlClient.SqlCommand
          Dim oSDA As New Microsoft.Data.SqlClient.SqlDataAdapter
          Dim oDT As New System.Data.DataTable
          Dim DBStartDateTime As Long = Date.Now.Ticks

          ' Each read of SQLParameters builds new parameter objects, so the set kept on the item
          ' and the set added to the command below are separate.
          oCacheItem.Parameters = oCacheItem.SQLParameters

          Try

            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' Turning a failed open into an exception sends it through the general catch, so
            ' Finalise reports it like any other failure.
            If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(oConn.ConnectionError)
            End If

            oCMD = New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = oConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oCacheItem.QueryTimeout, .CommandText = oCacheItem.ProcName}
            oCMD.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)

            oSDA.SelectCommand = oCMD

            ' BeginLoadData suspends notifications, index maintenance and constraints while Fill
            ' loads rows; EndLoadData restores them.
            oDT.BeginLoadData()
            oSDA.Fill(oDT)
            oDT.EndLoadData()

            Dim RowsCount = oDT.Rows.Count
            ' Example: with MaxRows 1000 and 1500 rows returned, IsMaxRows is set and only the
            ' first 1000 rows are kept.
            If RowsCount > oCacheItem.MaxRows Then
              oCacheItem.IsMaxRows = True
              oDT = oDT.AsEnumerable.Take(oCacheItem.MaxRows).CopyToDataTable
            End If

            oCacheItem.MasterData = oDT

            ' Only a completed fill reaches the cache; failures below are finalised but not added.
            CacheItemList.Add(oCacheItem)

            oCacheItem.Finalise(oldUserName, DBStartDateTime, Nothing, Nothing, Nothing, False)


          Catch ex As Microsoft.Data.SqlClient.SqlException
            ' SQL errors go in their own Finalise argument, separate from other exceptions.
            oCacheItem.Finalise(oldUserName, DBStartDateTime, Nothing, Nothing, ex, False)
          Catch ex As Exception
            oCacheItem.Finalise(oldUserName, DBStartDateTime, Nothing, ex, Nothing, False)
          Finally
            ' Runs on success and failure, releasing the connection and the adapter either way.
            oConn?.CloseConn()
            oConn.Dispose()
            oSDA.Dispose()
          End Try

          ' Provision - End     ***************************************************************************************************

          If Not oCacheItem.Success Then
            ' A failed fetch is returned as it is, without filtering.
            Return oCacheItem
          End If
        End If

        If oCacheItem.IsMaxRows Then
          ' The hook runs only when a handler is set, whether the truncated data was fetched now
          ' or reused from the cache.
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)
        End If

        ' Callers get a new item with its own table, so their changes never reach the cached
        ' MasterData.
        Return oCacheItem.ApplyLinq(TaxCapitalGainPropertyID, TaxReturnID, WebUID)

      Finally
        ' Runs on every exit, including the early returns above.
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxCapitalGainPropertyID As Integer?
    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Rebuilt on each read with both IDs as input parameters; a SqlParameter can belong to only
    ''' one collection, so each command needs fresh objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
          lParameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxCapitalGainPropertyID))
          lParameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxReturnID))
        Return lParameters
      End Get
    End Property

    ''' <summary>
    ''' Holds the same two parameters as SQLParameters.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        lParameters.AddRange(SQLParameters)
        Return lParameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxCapitalGainPropertyID As Integer?, TaxReturnID As Integer?)
      Me.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
      Me.TaxReturnID = TaxReturnID

    End Sub

    Public Function ApplyLinq(ByVal TaxCapitalGainPropertyID As Integer?, ByVal TaxReturnID As Integer?, ByVal WebUID As Integer?) As TELRAREL.Common.DAL.Silos.TaxCapitalGainPropertyImprovement_SimpleList.CacheItem

      Dim SecurityList As List(Of Integer?) = New List(Of Integer?)
      ' The constructor values are replaced at once, so the copy carries the request's IDs rather
      ' than the cached item's.
      Dim oCacheItem As New CacheItem(Me.TaxCapitalGainPropertyID, Me.TaxReturnID)
      oCacheItem.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
      oCacheItem.TaxReturnID = TaxReturnID

      oCacheItem.CacheItemID = CacheItemID
      oCacheItem.CacheExpiryMins = CacheExpiryMins
      oCacheItem.ExpiryDateTime = ExpiryDateTime
      oCacheItem.ProcName = ProcName
      oCacheItem.RootName = RootName
      oCacheItem.RootDisplayName = RootDisplayName
      oCacheItem.IsMaxRows = IsMaxRows

      If WebUID.HasValue Then
        ' Client IDs the user may see, taken as distinct values from the row-security data for
        ' this WebUID.
        SecurityList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
      End If

      If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
        Dim list2 As System.Collections.Generic.IEnumerable(Of System.Data.DataRow)
        Try
          ' With a WebUID, a row passes if its CLIENTID is Nothing or in SecurityList, and each ID
          ' test applies only when that ID was requested. Example: for a WebUID with clients 10
          ' and 11 and TaxReturnID 5, rows with client and return (10, 5) and (Nothing, 5) pass,
          ' while (12, 5) and (10, 6) do not.
          list2 = From row In MasterData
                  Where (If(WebUID IsNot Nothing, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing AndAlso
                                                  Not SecurityList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), False, True), True) _
               AndAlso If(oCacheItem.TaxCapitalGainPropertyID IsNot Nothing, If(oCacheItem.TaxCapitalGainPropertyID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID) = oCacheItem.TaxCapitalGainPropertyID), True) _
               AndAlso If(oCacheItem.TaxReturnID IsNot Nothing, If(oCacheItem.TaxReturnID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXRETURNID) = oCacheItem.TaxReturnID), True)
                  )
                  Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxCapitalGainPropertyImprovement_SimpleList", ex)
        End Try
        ' The query is deferred, so Count here and CopyToDataTable below run the filter against
        ' MasterData.
        If list2 IsNot Nothing AndAlso list2.Count > 0 Then
          oCacheItem.MasterData = list2.CopyToDataTable
        Else
          ' CopyToDataTable rejects an empty sequence, so an empty result becomes a schema-only
          ' Clone that keeps the columns for callers.
          oCacheItem.MasterData = MasterData.Clone
        End If

      Else
        oCacheItem.MasterData = MasterData.Copy
      End If

      Return oCacheItem

    End Function

  End Class

  ''' <summary>
  ''' Column names used to read MasterData rows; each value equals its own name.
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = NameOf(CLIENTID)
    Public PROPERTYIMPROVEMENTFULLNAME As String = NameOf(PROPERTYIMPROVEMENTFULLNAME)
    Public TAXCAPITALGAINPROPERTYID As String = NameOf(TAXCAPITALGAINPROPERTYID)
    Public TAXCAPITALGAINPROPERTYIMPROVEMENTID As String = NameOf(TAXCAPITALGAINPROPERTYIMPROVEMENTID)
    Public TAXRETURNID As String = NameOf(TAXRETURNID)
  End Module

End Namespace
