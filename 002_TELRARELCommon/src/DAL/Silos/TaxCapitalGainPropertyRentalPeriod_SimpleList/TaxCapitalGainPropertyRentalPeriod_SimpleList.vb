Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod_SimpleList

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxCapitalGainPropertyRentalPeriod_SimpleList"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID, so no match and duplicate IDs both
        ' give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal TaxCapitalGainPropertyID As Integer? = Nothing,
                          Optional ByVal TaxReturnID As Integer? = Nothing,
                          Optional ByVal WebUID As Integer? = Nothing) As CacheItem
      Dim cacheEntry = New CacheItem(TaxCapitalGainPropertyID, TaxReturnID)
      cacheEntry.ProcName = NameOf(Framework.Procs.usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList)
      cacheEntry.RootName = "TaxCapitalGainPropertyRentalPeriod_SimpleList"
      cacheEntry.RootDisplayName = "TaxCapitalGainPropertyRentalPeriod_SimpleList"
      Dim compositeUsername As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now

      'hourglass
      Try

        ' check that we have supplied a WebUID which is required for row security
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' With row security on, a call without a WebUID returns at once without touching the
          ' cache or the database.
          cacheEntry.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cacheEntry
        End If

        ' determine composite username if we have a WebUID (cache expiry is different depending on role)
        If WebUID.HasValue Then
          Dim dataLayerResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dataLayerResult.Success Then
            cacheEntry.Finalise(compositeUsername, Nothing, dataLayerResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheEntry
          Else
            ' Only the first row of the security lookup is read. The username is carried into
            ' every later Finalise call.
            compositeUsername = dataLayerResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        ' remove expired items from cache
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' see if we have cache item
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

          ' A truncated result may lack rows for a narrower filter, so a max-rows item is reused
          ' only when both IDs match the request exactly, including both being Nothing. Such an
          ' item is served without refreshing from the database.
          If item.IsMaxRows Then

            'WITH MAXROWS=true, if this cache item fits what we're looking for, then use it (NB, note doesn't get fresh data!)
            If GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) AndAlso
                GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              cacheEntry = item
              Exit For
            End If

          Else

            ' WITHOUT MAXROWS=true, we start with the most recent cache item (by ExpiryDateTime) and look for a
            ' a match which should be the most up to date data.  For example, if we ask for a list of records for
            ' a specific uid but previously there was a call to get all users then we use the all uid list as it
            ' is more up to date.
            If (item.TaxCapitalGainPropertyID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID)) AndAlso
              (item.TaxReturnID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)) Then
              cacheEntry = item
              Exit For
            End If

          End If

        Next

        ' MasterData is still Nothing only when no cached item matched, so only a miss goes to the
        ' database.
        If cacheEntry.MasterData Is Nothing Then

          ' The tick count gives this item an ID that the CacheExists indexer can look up.
          cacheEntry.CacheItemID = Date.Now.Ticks
          cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList)
          cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList)
          cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList)

          ' set up variables for reading from db
          Dim dbconn As New Connection
          Dim sqlCmd As SqlClient.SqlCommand
          Dim sqlDA As New SqlClient.SqlDataAdapter
          Dim sqlDT As New DataTable
          Dim retryCount As Long = Date.Now.Ticks
          cacheEntry.Parameters = cacheEntry.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' open connection to db and setup command and data adaptor to use it
            If Not dbconn.OpenConn(_appDbCredentials.Server, _
                                    _appDbCredentials.Database, _
                                    _appDbCredentials.UserName, _
                                    _appDbCredentials.Password) Then
              Throw New Exception(dbconn.ConnectionError)
            End If
            sqlCmd = New SqlClient.SqlCommand With {
                .Connection = dbconn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = cacheEntry.QueryTimeout,
                .CommandText = cacheEntry.ProcName
            }
            ' Both IDs are sent even when Nothing, and together they form the key the cache lookup
            ' matches on.
            sqlCmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
            sqlDA.SelectCommand = sqlCmd

            ' read data into local table
            sqlDT.BeginLoadData()
            sqlDA.Fill(sqlDT)
            sqlDT.EndLoadData()

            ' see if we have hit max rows
            If sqlDT.Rows.Count > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              sqlDT = sqlDT.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
            End If

            ' get data into cache
            cacheEntry.MasterData = sqlDT
            ' The item is added only after the fill and any truncation succeed. A failure jumps to
            ' a Catch first, so failed reads are never cached.
            CacheItemList.Add(cacheEntry)

            ' finalise
            cacheEntry.Finalise(compositeUsername, retryCount, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException
            ' SQL errors go in a separate argument from other exceptions, so Finalise can tell the
            ' two apart.
            cacheEntry.Finalise(compositeUsername, retryCount, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheEntry.Finalise(compositeUsername, retryCount, Nothing, ex, Nothing, False)
          Finally
            If dbconn IsNot Nothing Then dbconn.CloseConn()
            dbconn.Dispose()
            sqlDA.Dispose()
          End Try

          ' make sure data layer succeeded.  Not succeeding won't add to the cache so
          ' calling successive functions will retry db each time
          If Not cacheEntry.Success Then
            Return cacheEntry
          End If

        End If

        ' see if reached max row count
        If cacheEntry.IsMaxRows Then

          ' cacheItem has data which is what we want but has exceeded max row count
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)

        End If

        ' return applying linq
        Return cacheEntry.ApplyLinq(TaxCapitalGainPropertyID, TaxReturnID, WebUID)

      Finally
        ' This runs on every exit path, including the early returns before any database call.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry


  End Class

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Property TaxCapitalGainPropertyID As Integer?
    Property TaxReturnID As Integer?

    ''' <summary>
    ''' Builds a new list on each call. The parameter names must match those of the stored
    ''' procedure.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {
              Helpers.ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID),
              Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
             }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim returnList As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)()
        returnList.AddRange(SQLParameters)
        Return returnList
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxCapitalGainPropertyID As Integer?, TaxReturnID As Integer?)
      Me.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
      Me.TaxReturnID = TaxReturnID

    End Sub

    ''' <summary>
    ''' Builds a new CacheItem rather than filtering this one, so the cached MasterData keeps every
    ''' row for later requests.
    ''' </summary>
    Public Function ApplyLinq(TaxCapitalGainPropertyID As Integer?, TaxReturnID As Integer?,
                              WebUID As Integer?
                             ) As CacheItem

      ' get existing cache item and apply specific filters to what we want.
      ' keep bbl as with silo, the database returns the BBL as the first rows and then
      ' filters down (NB/ could sort if we wanted)

      ' apply row security (if any) - here we just need to bring back items which relate
      ' to clients the user has permission to see.  NB: The rowsecurity list is
      ' completely removed for client security users in the webusers collection that 
      ' GetCallingUser returns. Users table and Entity table rows are not deleted for client logins
      ' from the data returned from the procedure in case they want to return the record for the
      ' currently logged in user (e.g. they want to return UserName without hitting the row there
      ' being no rows and therefore no user for them in the table).  UserSummary object takes
      ' out the appropriate fields from the object for client logins

      ApplyLinq = New CacheItem(Me.TaxCapitalGainPropertyID, Me.TaxReturnID)
      ' The request's IDs replace the cached item's, so an item cached with a Nothing ID is
      ' narrowed to what the caller asked for.
      ApplyLinq.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
      ApplyLinq.TaxReturnID = TaxReturnID
      ApplyLinq.CacheItemID = CacheItemID
      ApplyLinq.CacheExpiryMins = CacheExpiryMins
      ApplyLinq.ExpiryDateTime = ExpiryDateTime
      ApplyLinq.ProcName = ProcName
      ApplyLinq.RootName = RootName
      ApplyLinq.RootDisplayName = RootDisplayName
      ApplyLinq.IsMaxRows = IsMaxRows

      Dim clientIDs As New List(Of Integer?)

      ' join
      If WebUID IsNot Nothing Then
        clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data,
                                      Silos.RowSecurity.Fields.CLIENTID)
      End If

      ' check if we'll need to change cacheItem.MasterData to filter by linq
      If WebUID IsNot Nothing OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then


        'filter data using Linq against master data
        Dim linqResults As IEnumerable(Of DataRow)
        Try
          'FILTER data
          linqResults = From row In MasterData
                        Where (WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) AndAlso
                        (If(ApplyLinq.TaxCapitalGainPropertyID Is Nothing,
                            True, (If(ApplyLinq.TaxCapitalGainPropertyID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID) = ApplyLinq.TaxCapitalGainPropertyID)))) AndAlso
                        (If(ApplyLinq.TaxReturnID Is Nothing,
                            True, (If(ApplyLinq.TaxReturnID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXRETURNID) = ApplyLinq.TaxReturnID))))
                        Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxCapitalGainPropertyRentalPeriod_SimpleList", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone: the
        ' same columns and no rows.
        If linqResults Is Nothing OrElse linqResults.Count = 0 Then
          ApplyLinq.MasterData = MasterData.Clone
        Else
          ApplyLinq.MasterData = linqResults.CopyToDataTable
        End If

      Else

        ' no linq action takes place (otherwise defacto select * from table command takes place)
        ApplyLinq.MasterData = MasterData.Copy

      End If

      Return ApplyLinq

    End Function

  End Class

  Public Module Fields

    ''' <summary>
    ''' These strings must match the column names returned by the stored procedure, since rows are
    ''' read by these names.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public RENTALPERIODFULLNAME As String = "RENTALPERIODFULLNAME"
    Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
    Public TAXCAPITALGAINPROPERTYRENTALPERIODID As String = "TAXCAPITALGAINPROPERTYRENTALPERIODID"
    Public TAXRETURNID As String = "TAXRETURNID"

  End Module

End Namespace
