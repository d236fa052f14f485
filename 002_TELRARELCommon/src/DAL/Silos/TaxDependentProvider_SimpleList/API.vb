' Loads the simple tax-dependent provider list for one optional tax return ID through
' usp_GetTaxDependentProvider_SimpleList, caches it per API instance, and filters the rows by
' client for the requesting web user. Get first enforces row security: with it switched on, a call
' without WebUID is finalised with no data, and a supplied WebUID is resolved to a composite user
' name. It then prunes expired items, reuses the matching cached item with the latest expiry or
' loads and trims a new table, and finally passes the item to CacheItem.ApplyLinq. The cache holds
' unfiltered tables keyed only by tax return ID, so one cached load serves every user and
' filtering happens on each call.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports System.Data
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxDependentProvider_SimpleList

Public Class API
#Region " Cache "

  ''' <summary>
  ''' Connection details given at construction and used for every database load.
  ''' </summary>
  Dim _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Per-instance cache of unfiltered loads; every user's call reads and prunes the same
  ''' collection.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxDependentProvider_SimpleList"

#End Region

#Region " Cache Methods "

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item carries the ID; a duplicated ID reports False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Construction "

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Data Access "

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim result As CacheItem = New CacheItem(TaxReturnID)

    ' update tracking fields
    result.ProcName = "usp_GetTaxDependentProvider_SimpleList"
    result.RootName = "TaxDependentProvider_SimpleList"
    result.RootDisplayName = "TaxDependentProvider_SimpleList"

    Dim compositeUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      ' This path returns before any cache lookup or load, finalised with its sixth argument True
      ' and no user name.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ' when applying first row security and no WebUID is provided then don't allow selection of data
        result.Finalise(Nothing, Nothing, , , , True)
        Return result
      ElseIf WebUID.HasValue Then
        ' use WebUID to return composite username
        Dim userResult As Framework.CacheItem
        ' The user lookup must succeed before anything else runs; on failure its extended error
        ' message is passed to Finalise and the result returns empty.
        userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not userResult.Success Then
          result.Finalise(compositeUserName, Nothing, userResult.ExtendedErrorMessage)
          Return result
        Else
          ' The composite user name from the first row is passed to every Finalise call below.
          compositeUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      ' clear down expired cache
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        ' Count is read once, so each item is taken from the front and re-added at the back only
        ' while unexpired, leaving only live items after the loop.
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' try cache
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

        ' does item match
        If cachedItem.IsMaxRows Then
          ' only return those max rows items when max rows or request is less than max rows
          ' so each call with more or less rows than max rows always takes the app layer top end to resolve exact data
          If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
            ' returning max rows for an exact request
            result = cachedItem
            ' Matching ignores WebUID, so a table loaded for one user is reused for any other,
            ' which is why per-user filtering is left to ApplyLinq.
            Exit For
          End If
        Else
          ' dealing with return with less rows than max rows
          If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
            ' exact match on parameters as a full set of data
            result = cachedItem
            Exit For
          End If
        End If

      Next

      ' No data on the chosen item means no cached item matched, so the new item is loaded.
      If result.MasterData Is Nothing Then

        ' load parameters objects
        result.CacheItemID = Date.Now.Ticks
        ' Settings come from the procedure's enum entry; the cache ID set above is the current
        ' tick count, so two loads in one tick share an ID.
        result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_SimpleList)
        result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_SimpleList)
        result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_SimpleList)

        ' access dataset
        Dim oConn As Framework.Connection = New Framework.Connection
        Dim oComm As SqlCommand
        Dim oDA As SqlDataAdapter = New SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Dim lngStart As Long = DateTime.Now.Ticks

        ' Each SQLParameters read creates new SqlParameter objects, so Parameters and the command
        ' hold separate instances, as a SqlParameter cannot belong to two collections.
        result.Parameters = result.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' An open failure becomes an exception so the general catch finalises it with the
          ' connection error.
          If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(oConn.ConnectionError)
          End If

          oComm = New SqlCommand
          With oComm
            .Connection = oConn.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = result.QueryTimeout
            .CommandText = result.ProcName
          End With
          oComm.Parameters.AddRange(result.SQLParameters.ToArray)

          oDA.SelectCommand = oComm
          dt.BeginLoadData()
          oDA.Fill(dt)
          dt.EndLoadData()

          Dim rowCount As Integer = dt.Rows.Count
          ' Example: MaxRows 200 and 350 rows returned sets IsMaxRows and keeps rows 1 to 200; the
          ' trimmed, unfiltered table is what gets cached.
          If rowCount > result.MaxRows Then
            result.IsMaxRows = True

            ' fetch only the first result.MaxRows rows from the returned dataset
            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
          End If

          result.MasterData = dt

          ' Added before Finalise and only after Fill and trimming have succeeded, so failed loads
          ' are never cached.
          CacheItemList.Add(result)

          result.Finalise(compositeUserName, lngStart)

        Catch ex As SqlException
          ' an sql exception has been thrown
          result.Finalise(compositeUserName, lngStart, , , ex)
        Catch ex As Exception
          ' SQL errors and other errors go to different Finalise argument positions, each with the
          ' composite user name.
          result.Finalise(compositeUserName, lngStart, , ex)
        Finally

          oConn?.CloseConn()
          oConn.Dispose()
          oDA.Dispose()
        End Try

        ' Failures return the unfiltered item directly, skipping the row-limit handler and
        ' ApplyLinq.
        If Not result.Success Then
          Return result
        End If

      End If

      ' The handler receives the cached, unfiltered item rather than the user's filtered copy.
      If result.IsMaxRows Then
        ' limit return to maxrows users last requested rows
        RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      End If

      ' ApplyLinq returns a new item, so the cached item and its MasterData stay unfiltered for
      ' later callers.
      Return result.ApplyLinq(WebUID)

    Finally
      ' Runs on every exit, including the early row-security returns that never showed the
      ' hourglass.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class

#Region " CacheExpiry "

Public Class CacheExpiry

End Class

#End Region

#Region " CacheItem "

Public Class CacheItem
  Inherits Framework.CacheItem

#Region " Construction "

  Public Sub New()
  End Sub

  Public Sub New(TaxReturnID? As Integer)
    Me.TaxReturnID = TaxReturnID
  End Sub

#End Region

#Region " Linq "

  ''' <summary>
  ''' Copies the tracking fields into a new CacheItem and gives it either a client-filtered table
  ''' for WebUID or, without WebUID, a full copy of MasterData, so callers' edits never reach the
  ''' cached table.
  ''' </summary>
  Public Function ApplyLinq(WebUID? As Integer) As CacheItem
    Dim result As CacheItem = New CacheItem(TaxReturnID) With {
      .CacheItemID = Me.CacheItemID,
      .CacheExpiryMins = Me.CacheExpiryMins,
      .ExpiryDateTime = Me.ExpiryDateTime,
      .ProcName = Me.ProcName,
      .RootName = Me.RootName,
      .RootDisplayName = Me.RootDisplayName,
      .IsMaxRows = Me.IsMaxRows
      }

    Dim RowSecurity_Clients As New List(Of Integer?)

    ' clients
    If WebUID.HasValue Then
      ' The user's allowed client IDs are the distinct CLIENTID values of the row-security data
      ' fetched for WebUID.
      RowSecurity_Clients = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    If WebUID.HasValue Then
      ' apply row security
      Dim filteredTable As IEnumerable(Of DataRow)
      Try
        ' A row passes when its CLIENTID is null or is one of the user's clients. Example: allowed
        ' clients {3, 7} and rows with CLIENTID 3, 5 and null keep the 3 and null rows.
        filteredTable = From row In Me.MasterData
          Where Not WebUID.HasValue OrElse
                Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse
                RowSecurity_Clients.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
          Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxDependentProvider_SimpleList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when no row passes, the schema-only Clone
      ' is used and the caller gets the columns with no rows.
      If filteredTable IsNot Nothing AndAlso filteredTable.Count > 0 Then
        result.MasterData = filteredTable.CopyToDataTable
      Else
        result.MasterData = MasterData.Clone
      End If

    Else
      ' return master table
      result.MasterData = MasterData.Copy
    End If

    Return result
  End Function

#End Region

#Region " Properties "

  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' Builds a new one-entry list on every read, with a null TaxReturnID passed as is to the helper.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list holding the parameters of one SQLParameters read.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim pars As New List(Of SqlParameter)
      pars.AddRange(SQLParameters)
      Return pars
    End Get
  End Property

#End Region

End Class

#End Region

#Region " Fields "

''' <summary>
''' Column names of the returned rows; CLIENTID drives the row-security filter in ApplyLinq.
''' </summary>
Public Module Fields

  Public TAXDEPENDENTPROVIDERFULLNAME As String = "TAXDEPENDENTPROVIDERFULLNAME"
  Public TAXDEPENDENTPROVIDERID As String = "TAXDEPENDENTPROVIDERID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public CLIENTID As String = "CLIENTID"

End Module

#End Region

End Namespace
