' Serves country lookups from an in-process cache and runs the usp_GetCountry stored procedure
' only when no cached result can answer the request. Get first applies the row-security check and
' resolves the caller's composite user name. It then sweeps expired entries out of CacheItemList
' and searches the rest for one whose filters cover the request. On a miss it queries the
' database, truncates to the configured row limit and adds the result to the list. A successful
' lookup, cached or fresh, is narrowed to the requested filters by CacheItem.ApplyLinq, and the
' list is shared by every call on the same API instance.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.Common

Namespace DAL.Silos.Country
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Holds the cached results for this instance; an entry is added only after its query has filled
  ''' MasterData, and is removed by the expiry sweep in Get.
  ''' </summary>
  Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Country"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached entry carries this id; ids come from DateTime.Now.Ticks
      ' when an entry is created.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](
    Optional CountryID As Integer? = Nothing,
    Optional IsNotUS As Boolean = False,
    Optional IsISO3166Country As Boolean = False,
    Optional IsStandardCountry As Boolean = False,
    Optional WebUID As Integer? = Nothing
    ) As CacheItem

    Dim newLookup As New CacheItem(CountryID, IsNotUS, IsISO3166Country, IsStandardCountry) With {
      .ProcName = "usp_GetCountry",
      .RootName = "Country",
      .RootDisplayName = "Country"
    }

    Dim CacheKeyUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' With row security on and no WebUID, the request is finalised with its last flag set and
      ' returned without data, before the cache or the database is touched.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then _
        newLookup.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) : Return newLookup

      ' The composite user name read here is passed to every later Finalise call; a failed user
      ' lookup ends the call with that lookup's error message.
      If WebUID.HasValue Then
        Dim CIUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not CIUser.Success Then
          newLookup.Finalise(CacheKeyUserName, Nothing, CIUser.ExtendedErrorMessage, Nothing, Nothing, False) : Return newLookup
        Else
          CacheKeyUserName = CIUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      ' Count is read once, so each entry present at the start is taken once and put back only if
      ' not yet expired; with three entries of which one has expired, two remain afterwards.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      ' Entries with the latest ExpiryDateTime are tried first, so the freshest covering entry
      ' wins.
      For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

        ' A truncated entry holds only part of its result, so it is reused only when every filter
        ' matches the request exactly.
        If existingItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(existingItem.CountryID, CountryID) _
            OrElse Not GeneralHelpers.ExactMatch(existingItem.IsNotUS, IsNotUS) _
            OrElse Not GeneralHelpers.ExactMatch(existingItem.IsISO3166Country, IsISO3166Country) _
            OrElse Not GeneralHelpers.ExactMatch(existingItem.IsStandardCountry, IsStandardCountry) Then
            Continue For
          End If
          newLookup = existingItem : Exit For
        End If

        ' A complete entry covers the request when each cached filter is unset or equal; an entry
        ' cached with no CountryID and all flags False answers any request, while one cached with
        ' IsNotUS True cannot answer IsNotUS False.
        If existingItem.CountryID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.CountryID, CountryID) Then
          If Not existingItem.IsNotUS OrElse existingItem.IsNotUS = IsNotUS Then
            If Not existingItem.IsISO3166Country OrElse existingItem.IsISO3166Country = IsISO3166Country Then
              If Not existingItem.IsStandardCountry OrElse existingItem.IsStandardCountry = IsStandardCountry Then
                newLookup = existingItem : Exit For
              End If
            End If
          End If
        End If

      Next

      ' MasterData is still Nothing only when no cached entry was taken, because entries join the
      ' list only after MasterData is set.
      If newLookup.MasterData Is Nothing Then

        newLookup.CacheItemID = DateTime.Now.Ticks
        newLookup.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCountry)
        newLookup.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCountry)
        newLookup.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCountry)

        Dim dbConnection As New Connection
        Dim command As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim resultTable As New DataTable

        Dim queryStartTicks As Long = DateTime.Now.Ticks

        newLookup.Parameters = newLookup.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open is thrown as a plain Exception, so the general Catch below finalises it
          ' with the connection error.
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

          ' A Nothing MaxRows means no limit; with MaxRows 500 and 620 rows returned, only the
          ' first 500 are kept and IsMaxRows is set.
          Dim isMaxRows As Boolean? = If(newLookup.MaxRows Is Nothing, Nothing, rowCount > newLookup.MaxRows)

          If isMaxRows Then
            newLookup.IsMaxRows = True
            resultTable = resultTable.AsEnumerable.Take(newLookup.MaxRows).CopyToDataTable
          End If

          newLookup.MasterData = resultTable

          ' The unfiltered table is cached, so later requests with narrower filters can be
          ' answered from it.
          CacheItemList.Add(newLookup)

          newLookup.Finalise(CacheKeyUserName, queryStartTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException

          ' SQL errors and other errors go to separate Finalise arguments.
          newLookup.Finalise(CacheKeyUserName, queryStartTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          newLookup.Finalise(CacheKeyUserName, queryStartTicks, Nothing, ex, Nothing, False)

        Finally

          ' Runs on success and failure alike, releasing the connection and the adapter.
          If dbConnection IsNot Nothing Then dbConnection.CloseConn()
          dbConnection.Dispose()
          adapter.Dispose()

        End Try

        ' A failed query returns the lookup as it stands and skips the filter step.
        If Not newLookup.Success Then Return newLookup

      End If

      ' Raised for truncated data whether it came from the cache or from the database.
      If newLookup.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newLookup)

      ' Returns a new item holding only the rows that meet this request's filters, so the cached
      ' table stays as it was.
      Return newLookup.ApplyLinq(
      CountryID,
      IsNotUS,
      IsISO3166Country,
      IsStandardCountry
      )

    Finally
      ' Also runs on the early returns, so the hourglass shown before a query is hidden again.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
