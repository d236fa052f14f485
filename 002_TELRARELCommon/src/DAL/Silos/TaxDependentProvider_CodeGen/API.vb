Option Strict On
Option Explicit On
Option Infer On

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports System.Linq
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq.DALLinqF

Namespace DAL.Silos.TaxDependentProvider_CodeGen
  ''' <summary>
  ''' Wraps usp_GetTaxDependentProvider_CodeGen. Each instance keeps its own cache list, so two
  ''' instances never share fills.
  ''' </summary>
  Public Class API

#Region "Fields"
    '############################################################################

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

#End Region

#Region "Constructor"
    '############################################################################

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

      ' ensure cache is initialised
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "TaxDependentProvider_CodeGen"
      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>Cache item exists</summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' check for cacheitem existence
        Dim hasListing As Integer = (From item As CacheItem In CacheItemList
                                     Where item.CacheItemID = id).Count

        ' True only when exactly one item has this id. Zero items or duplicate ids both give
        ' False.
        If hasListing = 1 Then
          Return True
        Else
          Return False
        End If

      End Get
    End Property

#End Region

#Region "Methods"
    '############################################################################

    '''<summary>stored procedure: usp_GetTaxDependentProvider_CodeGen</summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing _
      , Optional IsActive As Boolean = False _
      , Optional IsNotActive As Boolean = False _
      , Optional TSJTypeID As Integer? = Nothing _
    ) As CacheItem

      Dim cis As CacheItem
      ' This entry has no MasterData. If no cached item replaces it in the loop below, the Nothing
      ' check triggers a query.
      Dim cacheEntry As New CacheItem(TaxReturnID:=TaxReturnID)
      cacheEntry.ProcName = "usp_GetTaxDependentProvider_CodeGen"
      cacheEntry.RootName = "TaxDependentProvider_CodeGen"
      cacheEntry.RootDisplayName = "TaxDependentProvider_CodeGen"

      ' for direct walk up logging !
      Dim callChain As String = Nothing

      ' signal time for use with offline / runs between day and a bit :)
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        '## Cache cleanup - must be run prior to cache access
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        '## Acuire cacheItem from cache
        ' locate by greatest expiry date - assures latest cache fill if present, if record not present one will be appended otherwise the following code will lead to a requery
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' Both branches accept only an exact TaxReturnID match. Items are ordered by descending
          ' expiry, so the newest matching fill wins.
          If item.IsMaxRows Then
            ' when potentially applicable use max rows cached item only on exact match
            If ExactMatch(item.TaxReturnID, TaxReturnID) = False Then
              Continue For
            End If
            cacheEntry = item
            Exit For
          Else
            ' else an exact match is acceptable
            If ExactMatch(item.TaxReturnID, TaxReturnID) = True Then
              cacheEntry = item
              Exit For
            End If
          End If
        Next

        '## requery if null - cache invalidation or new entry
        If cacheEntry.MasterData Is Nothing Then

          ' assign cache identification
          cacheEntry.CacheItemID = DateTime.Now.Ticks

          ' assign cache item duration
          cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_CodeGen)
          ' Timeout, expiry and row cap all come from the same setting key.
          cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_CodeGen)
          cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependentProvider_CodeGen)

          '### Dal eg from companies
          Dim dbconn As New TELRAREL.Common.DAL.Framework.Connection ' db collaborator
          Dim cmd As SqlCommand                                 ' the command to apply to the db
          Dim da As New SqlDataAdapter                          ' the adapter to populate the table
          Dim dt As New DataTable                               ' the datatable to hold the returned data
          ' Start ticks, passed to Finalise to time the query.
          Dim sw As Long = DateTime.Now.Ticks                   ' time the query
          cacheEntry.Parameters = cacheEntry.SQLParameters

          Try

            ' signal DAL start allowing UI to present a progress whirler
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' db connection
            If dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(dbconn.ConnectionError)
            End If

            '  sqlParameters
            cmd = New SqlCommand()
            cmd.Connection = dbconn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheEntry.QueryTimeout
            cmd.CommandText = cacheEntry.ProcName
            ' SQLParameters builds fresh objects here, because a SqlParameter already held by
            ' another command's collection cannot be added again.
            cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
            da.SelectCommand = cmd

            ' perfmatters - no triggering of change events
            dt.BeginLoadData()
            ' get data
            da.Fill(dt)
            dt.EndLoadData()

            ' signal if max rows applied ie if rows > maxRows then isMaxRows = True and only maxRows rows are kept

            Dim rc As Integer = dt.Rows.Count
            ' For example, MaxRows 500 with 620 rows returned sets IsMaxRows and keeps the first
            ' 500. If MaxRows is Nothing, the comparison is not True and nothing is trimmed.
            If rc > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
            End If

            ' The entry is added to the cache only after a successful fill. A failed query never
            ' reaches this line, so the next call queries again.
            cacheEntry.MasterData = dt

            ' add to the list for the next caller
            CacheItemList.Add(cacheEntry)


            '### results status ( including success) - no rows present shall not throw an error just an empty table, however a query exception or access error is trapped
            cacheEntry.Finalise(callChain, sw, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            cacheEntry.Finalise(callChain, sw, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheEntry.Finalise(callChain, sw, Nothing, ex, Nothing, False)
          Finally
            ' This runs on success and failure alike, so the connection and adapter are released
            ' even when Fill throws.
            If Not dbconn Is Nothing Then
              dbconn.CloseConn()
            End If
            dbconn.Dispose()
            da.Dispose()

          End Try


          ' A failed query is returned unfiltered with its error state. Exit Try still runs the
          ' outer Finally, so the hour glass is hidden.
          If cacheEntry.Success = False Then
            ' cacheentry.success reflects true false for ex and sqlcatch above - make a decision on return here
            cis = cacheEntry
            Exit Try
          End If

        End If

        ' reduce data available by linq predicates
        If cacheEntry.IsMaxRows Then
          ' The callback sees the full cached entry before any filtering.
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)

        End If
        ' Filtering happens in memory, so one cached fill per TaxReturnID serves every mix of
        ' IsActive, IsNotActive and TSJTypeID.
        cis = cacheEntry.ApplyLinq(IsActive:=IsActive, IsNotActive:=IsNotActive, TSJTypeID:=TSJTypeID)

      Finally
        ' signal end of DAL - advise appserverv
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
      ' return data

      Return cis

    End Function


#End Region

  End Class
End Namespace
