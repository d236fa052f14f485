' Loads the tax-dependent provider list for one optional tax return ID through the
' usp_GetTaxDependentProvider_List stored procedure and keeps each loaded result in an in-memory
' cache shared by all calls on the same API instance. Get first drops expired items, then reuses
' the matching cached item with the latest expiry. Only on a miss does it open a connection, fill
' a DataTable, trim it to the configured row limit and cache it. CacheItem carries the parameter
' value and builds the SQL parameter list, and Fields names the columns of the returned rows.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports System.Data
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxDependentProvider_List

Public Class API
#Region " Cache "

  ''' <summary>
  ''' Connection details supplied at construction; every database load in Get opens its connection
  ''' with them.
  ''' </summary>
  Dim _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Shared cache of loaded results for this instance; Get both prunes it and appends to it, and
  ''' the concurrent collection allows takes and adds from calls running at the same time.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxDependentProvider_List"

#End Region

#Region " Cache Methods "

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has the ID, so an ID held by two items, as two
      ' loads in the same clock tick would produce, reports False.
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

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
    Dim result As CacheItem = New CacheItem(TaxReturnID)

    ' update tracking fields
    result.ProcName = "usp_GetTaxDependentProvider_List"
    result.RootName = "TaxDependentProvider_List"
    result.RootDisplayName = "TaxDependentProvider_List"

    Dim compositeUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    ' The outer Finally hides the hourglass on every exit, including cache hits and failed loads,
    ' although it is shown only when a load starts.
    Try

      ' clear down expired cache
      For n = 1 To CacheItemList.Count
        ' The count is read once, so each pass takes one item from the front of the default
        ' queue-backed collection and puts it back at the end only if it is unexpired; after Count
        ' passes every original item has been checked once.
        Dim taken As CacheItem = Nothing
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
            ' Scanning runs latest expiry first, so among several items matching the tax return ID
            ' the longest-lived one is returned; both branches apply the same ID test, so a
            ' trimmed item matches as readily as a full one.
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

      ' No data on the chosen result means no cached item matched, so the new item is loaded from
      ' the database.
      If result.MasterData Is Nothing Then

        ' load parameters objects
        result.CacheItemID = Date.Now.Ticks
        ' Timeout, expiry minutes and row limit come from per-procedure settings looked up by the
        ' procedure's enum value.
        result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_List)
        result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_List)
        result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_List)

        ' access dataset
        Dim oConn As Framework.Connection = New Framework.Connection
        Dim oComm As SqlCommand
        Dim oDA As SqlDataAdapter = New SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Dim lngStart As Long = DateTime.Now.Ticks

        ' SQLParameters builds new SqlParameter objects on each read, so the list kept in
        ' Parameters and the one added to the command are separate instances, as a SqlParameter
        ' cannot sit in two parameter collections at once.
        result.Parameters = result.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open is turned into an exception so it reaches the general catch with the
          ' connection's error text.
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
          ' Load mode suspends notifications, index upkeep and constraints while Fill adds rows,
          ' and EndLoadData re-applies them once.
          dt.BeginLoadData()
          oDA.Fill(dt)
          dt.EndLoadData()

          Dim rowCount As Integer = dt.Rows.Count
          ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
          ' first 500 rows are kept and cached.
          If rowCount > result.MaxRows Then
            result.IsMaxRows = True

            ' fetch only the first result.MaxRows rows from the returned dataset
            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
          End If

          result.MasterData = dt

          ' The item is cached only after Fill and trimming succeed and before Finalise runs, so
          ' later calls with the same tax return ID reuse this table until pruning drops it as
          ' expired.
          CacheItemList.Add(result)

          result.Finalise(compositeUserName, lngStart)

        Catch ex As SqlException
          ' an sql exception has been thrown
          result.Finalise(compositeUserName, lngStart, , , ex)
        Catch ex As Exception
          ' SQL errors and other errors reach Finalise through different argument positions;
          ' neither path adds the item to the cache.
          result.Finalise(compositeUserName, lngStart, , ex)
        Finally

          oConn?.CloseConn()
          oConn.Dispose()
          oDA.Dispose()
        End Try

        ' Success is read after Finalise; a failed load is returned at once and skips the
        ' row-limit handler.
        If Not result.Success Then
          Return result
        End If

      End If

      ' Runs for both fresh and cached trimmed items, handing the whole item to the registered
      ' handler when one is set.
      If result.IsMaxRows Then
        ' limit return to maxrows users last requested rows
        RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      End If

      Return result

    Finally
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

#Region " Properties "

  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' Builds a new one-entry list on every read, passing a null TaxReturnID straight to the helper
  ''' as the value.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list holding the parameters that one SQLParameters read creates.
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
''' Column names of the rows the procedure returns, for reading fields from MasterData.
''' </summary>
Public Module Fields

  Public TAXDEPENDENTPROVIDERID As String = "TAXDEPENDENTPROVIDERID"
  Public PROVIDERNAME As String = "PROVIDERNAME"
  Public PROVIDERREF As String = "PROVIDERREF"
  Public PROVIDERTYPENAME As String = "PROVIDERTYPENAME"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public CLIENTID As String = "CLIENTID"
  Public PROVIDERSHORTADDRESS As String = "PROVIDERSHORTADDRESS"

End Module

#End Region

End Namespace
