' Serves country phone-code lookups from an in-process cache and runs usp_GetCountry_PhoneCode
' only when no cached result covers the requested CountryID. When a WebUID is given, Get resolves
' the caller's composite user name. It then drops expired entries from CacheItemList and looks for
' a covering entry. On a miss it queries the database, truncates to the configured row limit and
' caches the result. A successful lookup is then narrowed to the requested CountryID by the item's
' ApplyLinq. Unlike the Country lookup, no row-security check runs before the cache is used.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.Common

Namespace DAL.Silos.Country_PhoneCode
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Holds the cached results for this instance; an entry is added only after its query has filled
  ''' MasterData.
  ''' </summary>
  Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Country_PhoneCode"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached entry carries this tick-based id.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](
    Optional CountryID As Integer? = Nothing,
    Optional WebUID As Integer? = Nothing
    ) As CacheItem

    Dim newLookup As New CacheItem(CountryID) With {
      .ProcName = "usp_GetCountry_PhoneCode",
      .RootName = "Country_PhoneCode",
      .RootDisplayName = "Country_PhoneCode"
    }

    Dim CacheKeyUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' A failed user lookup ends the call with its error message; otherwise the composite user
      ' name is passed to every later Finalise call.
      If WebUID.HasValue Then
        Dim CIUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not CIUser.Success Then
          newLookup.Finalise(CacheKeyUserName, Nothing, CIUser.ExtendedErrorMessage, Nothing, Nothing, False) : Return newLookup
        Else
          CacheKeyUserName = CIUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      ' Count is read once, so each starting entry is taken once and returned only if not yet
      ' expired.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      ' Entries expiring latest are tried first.
      For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

        ' A truncated entry holds only part of its result, so it is reused only for exactly the
        ' same CountryID.
        If existingItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(existingItem.CountryID, CountryID) _
            Then
            Continue For
          End If
          newLookup = existingItem : Exit For
        End If

        ' A complete entry cached without a CountryID covers any request, because ApplyLinq
        ' narrows it afterwards.
        If existingItem.CountryID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.CountryID, CountryID) Then
          newLookup = existingItem : Exit For
        End If

      Next

      ' Still Nothing only on a cache miss, because cached entries always carry MasterData.
      If newLookup.MasterData Is Nothing Then

        newLookup.CacheItemID = DateTime.Now.Ticks
        newLookup.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCountry_PhoneCode)
        newLookup.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCountry_PhoneCode)
        newLookup.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCountry_PhoneCode)

        Dim dbConnection As New Connection
        Dim command As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim resultTable As New DataTable

        Dim queryStartTicks As Long = DateTime.Now.Ticks

        newLookup.Parameters = newLookup.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open becomes a plain Exception, which is handled by the general Catch below.
          If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConnection.ConnectionError)
          End If

          command = New SqlCommand With {
            .Connection = dbConnection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = newLookup.QueryTimeout,
            .CommandText = newLookup.ProcName
          }

          command.Parameters.AddRange(newLookup.SQLParameters.ToArray)
          adapter.SelectCommand = command
          resultTable.BeginLoadData()
          adapter.Fill(resultTable)
          resultTable.EndLoadData()

          Dim rowCount As Integer = resultTable.Rows.Count

          ' With MaxRows Nothing there is no limit; with MaxRows 200 and 250 rows, only the first
          ' 200 are kept and IsMaxRows is set.
          Dim isMaxRows As Boolean? = If(newLookup.MaxRows Is Nothing, Nothing, rowCount > newLookup.MaxRows)

          If isMaxRows Then
            newLookup.IsMaxRows = True
            resultTable = resultTable.AsEnumerable.Take(newLookup.MaxRows).CopyToDataTable
          End If

          newLookup.MasterData = resultTable

          ' The unfiltered table is cached for reuse by later requests.
          CacheItemList.Add(newLookup)

          newLookup.Finalise(CacheKeyUserName, queryStartTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException

          newLookup.Finalise(CacheKeyUserName, queryStartTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          newLookup.Finalise(CacheKeyUserName, queryStartTicks, Nothing, ex, Nothing, False)

        Finally

          If dbConnection IsNot Nothing Then dbConnection.CloseConn()
          dbConnection.Dispose()
          adapter.Dispose()

        End Try

        ' A failed query returns the lookup as it stands, without filtering.
        If Not newLookup.Success Then Return newLookup

      End If

      ' Raised for truncated data from either the cache or the database.
      If newLookup.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newLookup)

      Return newLookup.ApplyLinq(CountryID)

    Finally
      ' Also runs on the early returns, so the hourglass is hidden again.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
