' Fetches a tax return's non-US self-employment expense rows through a stored procedure and keeps
' them in an in-memory cache held by the API instance. Get first settles the caller's identity
' under row security, then drops expired entries and reuses the first cached item whose
' TaxReturnID matches. It queries the database only on a miss, truncating to the configured
' maximum row count. Paths that reach the data end in CacheItem.ApplyLinq, which returns a copy
' filtered to the client IDs the web user may see, so the cached table is not handed out.
Imports SqlClient = Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Runtime.CompilerServices
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSSelfEmploymentExpense
  Public Class API
    ''' <summary>
    ''' Used to open a fresh connection on each cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cache of fetched items; BlockingCollection allows items to be taken and re-added during
    ''' expiry cleanup.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_NonUSSelfEmploymentExpense"
    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or several matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' TaxReturnID selects the cache entry and is the procedure parameter; WebUID drives user
    ''' identity and row filtering.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                Optional WebUID As Integer? = Nothing) As CacheItem

      Dim callingItem As New CacheItem(TaxReturnID)
      callingItem.ProcName = "usp_GetTaxReturn_NonUSSelfEmploymentExpense"
      callingItem.RootName = "TaxReturn_NonUSSelfEmploymentExpense"
      callingItem.RootDisplayName = "TDO"

      Dim COMPOSITEUSERNAME As String = Nothing

      ' Recorded on every call, including those that return early.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        Select Case True
          ' With row security on, a call without a user gets back an item with no data and no
          ' query is run.
          Case RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue
            '-- cannot run dependent item if no user specified
            callingItem.Finalise(COMPOSITEUSERNAME, Nothing, Nothing, Nothing, Nothing, True)
            Return callingItem

          Case WebUID.HasValue
            Dim DBUserCI As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not DBUserCI.Success Then
              '-- db user failed therefore so does this table. set error and return
              callingItem.Finalise(COMPOSITEUSERNAME, Nothing, DBUserCI.ExtendedErrorMessage, Nothing, Nothing, False)
              Return callingItem
            Else
              ' The first row of the DB user result supplies the composite user name passed to
              ' every Finalise call below.
              COMPOSITEUSERNAME = DBUserCI.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
        End Select

        '-- remove expired cache entries
        For n = 1 To CacheItemList.Count
          ' The loop bound is read once, so each item present at the start is taken once and
          ' re-added only if its expiry is still ahead; with 3 items of which one expired a minute
          ' ago, 2 remain.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        '-- ready to process cache

        For Each item As CacheItem In (
            From item1 As CacheItem In CacheItemList
              Order By item1.ExpiryDateTime Descending
        )

          ' Entries are tried latest expiry first, so the freshest match wins; truncated entries
          ' are reused only on a TaxReturnID match and otherwise skipped.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              callingItem = item
              Exit For
            Else
              Continue For
            End If
          End If

          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            callingItem = item
            Exit For
          End If
        Next

        ' MasterData still Nothing means no cached entry matched, so the database is queried.
        If callingItem.MasterData Is Nothing Then
          ' The current time's tick count becomes the new entry's ID, which is what CacheExists
          ' looks up.
          callingItem.CacheItemID = Date.Now.Ticks
          callingItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmploymentExpense)
          callingItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmploymentExpense)
          callingItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmploymentExpense)

          Dim appdbConn As New Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim sqlQueryStart As Long = Date.Now.Ticks

          callingItem.Parameters = callingItem.SQLParameters

          Try
            ' The hourglass is shown only when the database is queried, but the outer Finally
            ' hides it on every call.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is raised as an exception so the general Catch below records it on the
            ' item.
            If Not appdbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(appdbConn.ConnectionError)

            cmd = New SqlClient.SqlCommand With {
                .Connection = appdbConn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = callingItem.QueryTimeout,
                .CommandText = callingItem.ProcName
              }
            cmd.Parameters.AddRange(callingItem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd
            ' BeginLoadData suspends notifications and constraint checks while Fill runs;
            ' EndLoadData turns them back on.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            Dim rl As Integer = dt.Rows.Count
            ' If MaxRows has no value the comparison is not True and nothing is cut. With MaxRows
            ' 500 and 620 rows returned, IsMaxRows becomes True and the first 500 rows are kept.
            If rl > callingItem.MaxRows Then
              callingItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(callingItem.MaxRows.Value).CopyToDataTable
            End If

            callingItem.MasterData = dt
            ' Reached only after a successful fill, so a failed query leaves nothing in the cache.
            CacheItemList.Add(callingItem)

            callingItem.Finalise(COMPOSITEUSERNAME, sqlQueryStart, Nothing, Nothing, Nothing, False)

          Catch sqlex As SqlClient.SqlException
            ' SQL errors and other exceptions are passed to Finalise in different argument
            ' positions.
            callingItem.Finalise(COMPOSITEUSERNAME, sqlQueryStart, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            callingItem.Finalise(COMPOSITEUSERNAME, sqlQueryStart, Nothing, ex, Nothing, False)
          Finally
            ' Runs whether or not the query succeeded.
            If appdbConn IsNot Nothing Then appdbConn.CloseConn()
            appdbConn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed item is returned as is, without row filtering.
          If Not callingItem.Success Then Return callingItem

        End If

        ' Lets the host react to truncated results, including ones served from the cache.
        If callingItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(callingItem)

        ' Callers get a filtered copy, so the cached item stays intact for later calls.
        Return callingItem.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit path, including the early returns above.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' TaxReturnID is both the key that API.Get compares cached items on and the only procedure
  ''' parameter.
  ''' </summary>
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return (New List(Of SqlClient.SqlParameter)({
          DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
         }))
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID

    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim returnItem As New CacheItem(Me.TaxReturnID)
      returnItem.CacheItemID = Me.CacheItemID
      returnItem.CacheExpiryMins = Me.CacheExpiryMins
      returnItem.ExpiryDateTime = Me.ExpiryDateTime
      returnItem.ProcName = Me.ProcName
      returnItem.RootName = Me.RootName
      returnItem.RootDisplayName = Me.RootDisplayName
      returnItem.IsMaxRows = Me.IsMaxRows

      Dim CLIENTIDS_Linq As New List(Of Integer?)
      ' The user's allowed client IDs; left empty without a WebUID.
      If WebUID.HasValue Then CLIENTIDS_Linq = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

      If WebUID.HasValue Then
        Dim returnRows As IEnumerable(Of DataRow)
        Try
          ' Keeps rows with a null CLIENTID and rows whose CLIENTID is among the allowed IDs.
          returnRows = Me.MasterData.AsEnumerable.Where(Function(row) If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, CLIENTIDS_Linq.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)).Select(Function(row) row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_NonUSSelfEmploymentExpense", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no rows falls through to Clone.
        If returnRows IsNot Nothing AndAlso returnRows.Count > 0 Then
          returnItem.MasterData = returnRows.CopyToDataTable
        Else
          ' Gives a schema-only table when the user may see none of the rows.
          returnItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' With no web user, the whole table is copied unfiltered.
        returnItem.MasterData = Me.MasterData.Copy
      End If

      Return returnItem
    End Function

  End Class

  ''' <summary>
  ''' Column names of the procedure's result; CLIENTID drives the row filter in ApplyLinq.
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public HASTAXSELFEMPLOYMENTEXPENSE_NONUS As String = "HASTAXSELFEMPLOYMENTEXPENSE_NONUS"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
  End Module

End Namespace
