' Serves TaxEmployer_CodeGen rows for each tax return through an in-memory cache with expiry.
' API.Get first drops expired entries, then reuses the newest entry whose TaxReturnID matches. If
' none matches, it runs usp_GetTaxEmployer_CodeGen, caps the rows at the configured maximum and
' stores the result. A successful call returns a fresh CacheItem from ApplyLinq, filtered by the
' IsActive and IsNotActive flags. Fields names the result columns that the filter reads.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxEmployer_CodeGen
  Public Class API

    ''' <summary>
    ''' Connection details used for every stored-procedure call this API makes.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Shared store of cached results. Get removes expired entries from it and appends new ones,
    ''' and BlockingCollection allows concurrent takes and adds.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxEmployer_CodeGen"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry has the given CacheItemID, which Get sets from clock
    ''' ticks at load time.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList
              Where item.CacheItemID = id).Count = 1
      End Get

    End Property

    ''' <summary>
    ''' IsActive and IsNotActive never reach the database; they only filter the cached rows
    ''' afterwards, so calls that differ only in these flags share one cache entry.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID? As Integer = Nothing, Optional IsActive As Boolean = Nothing, Optional IsNotActive As Boolean = Nothing) As CacheItem
      Dim oCacheToUse As New CacheItem(TaxReturnID) With {
          .ProcName = "usp_GetTaxEmployer_CodeGen",
          .RootName = "TaxEmployer_CodeGen",
          .RootDisplayName = "TaxEmployer_CodeGen"
      }
      'get the cache item that matches the call or create a new one

      Dim sError As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        ' Takes each entry out once and puts it back only if its expiry is still in the future, so
        ' expired entries are dropped. The count is read once before the loop, so entries added
        ' during it aren't revisited.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Newest expiry first, so when several entries match the same TaxReturnID the most
        ' recently loaded one is reused.
        For Each ochk As CacheItem In (From item As CacheItem In CacheItemList _
                  Order By item.ExpiryDateTime Descending)
          ' Whether or not an entry was truncated, it is reused only when ExactMatch accepts its
          ' TaxReturnID against the requested one.
          If ochk.IsMaxRows Then
            If GeneralHelpers.ExactMatch(ochk.TaxReturnID, TaxReturnID) Then
              oCacheToUse = ochk
              Exit For
            Else
              Continue For
            End If
          Else
            If GeneralHelpers.ExactMatch(ochk.TaxReturnID, TaxReturnID) Then
              oCacheToUse = ochk
              Exit For
            End If
          End If
        Next

        'if not then get the data and add it to the collection
        If oCacheToUse.MasterData Is Nothing Then
          ' No cached match was found. The new entry's ID is the current tick count, and its
          ' timeout, expiry minutes and row cap come from per-procedure settings.
          oCacheToUse.CacheItemID = Date.Now.Ticks
          oCacheToUse.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmployer_CodeGen)
          oCacheToUse.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmployer_CodeGen)
          oCacheToUse.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmployer_CodeGen)

          Dim oData As New Framework.Connection
          Dim oDataView As SqlDataAdapter
          Dim oDataTable As DataTable
          Dim callStart As Long

          oDataTable = New DataTable
          oDataView = New SqlDataAdapter

          'get the ticks when the call started
          callStart = Date.Now.Ticks

          ' Stores the parameters on the item. The command below gets fresh parameter objects,
          ' because each read of SQLParameters creates new ones.
          oCacheToUse.Parameters = oCacheToUse.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception, so the Catch below records it through Finalise
            ' like any other failure.
            If Not oData.OpenConn(_appDbCredentials.Server,
                                              _appDbCredentials.Database,
                                              _appDbCredentials.UserName,
                                              _appDbCredentials.Password) Then
              Throw New Exception(oData.ConnectionError)
            End If


            Dim cmd As New SqlCommand
            With cmd
              .Connection = oData.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = oCacheToUse.QueryTimeout
              .CommandText = oCacheToUse.ProcName
              .Parameters.AddRange(oCacheToUse.SQLParameters().ToArray)
            End With
            oDataView.SelectCommand = cmd

            ' BeginLoadData suspends notifications and constraint checks while Fill loads the
            ' rows.
            oDataTable.BeginLoadData()
            oDataView.Fill(oDataTable)
            oDataTable.EndLoadData()

            Dim loadedRows As Integer = oDataTable.Rows.Count
            ' Example: with MaxRows 500 and 650 rows returned, the first 500 are kept and the item
            ' is marked as truncated; with 500 rows or fewer, nothing changes.
            If loadedRows > oCacheToUse.MaxRows Then
              oCacheToUse.IsMaxRows = True
              oDataTable = (From oRow As DataRow In oDataTable
                            Take oCacheToUse.MaxRows).CopyToDataTable
            End If

            oCacheToUse.MasterData = oDataTable
            ' The unfiltered table is what gets cached; filtering happens only on the copy
            ' returned below.
            CacheItemList.Add(oCacheToUse)
            oCacheToUse.Finalise(sError, callStart, Nothing, Nothing, Nothing, False)

          Catch sqlex As SqlException
            ' SQL exceptions and other exceptions go to different Finalise arguments; if loading
            ' throws before the Add, the item is not cached.
            oCacheToUse.Finalise(sError, callStart, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            oCacheToUse.Finalise(sError, callStart, Nothing, ex, Nothing, False)
          Finally
            ' The connection and adapter are released whether or not loading succeeded.
            oData?.CloseConn()

            oData.Dispose()
            oDataView.Dispose()

          End Try

          ' Depending on Success as left by Finalise, a failed load returns the item as it is,
          ' without max-rows handling or filtering.
          If Not oCacheToUse.Success Then
            Return oCacheToUse
          End If

        End If

        ' The optional max-rows handler receives the cached item, not the filtered copy.
        If oCacheToUse.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheToUse)

        Return oCacheToUse.ApplyLinq(IsActive, IsNotActive)

      Finally
        ' Runs on every exit from Get, including the cache-hit and failure returns.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try
    End Function

  End Class

  Public Class CacheExpiry
  End Class

  ''' <summary>
  ''' One cached procedure result keyed by TaxReturnID. The same type is used for the filtered copy
  ''' returned to callers, which also carries the two flags.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim returnValue As New List(Of SqlParameter) From {
              Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
          }
        Return returnValue
      End Get
    End Property

    ''' <summary>
    ''' Filter flags, set only on copies made by ApplyLinq; a flag that is True requires the
    ''' same-named Boolean column to be True.
    ''' </summary>
    Public Property IsActive As Boolean
    Public Property IsNotActive As Boolean

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim returnValue As New List(Of SqlParameter) From {
                        Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                        Helpers.ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive)
              }

        returnValue.AddRange(SQLParameters) 'add any fixed call parameters not defined on the Stored Procedure below
        Return returnValue
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Builds the returned copy with this item's metadata and the requested flags, and filters rows
    ''' from MasterData, which must already be loaded.
    ''' </summary>
    Public Function ApplyLinq(
                 IsActive As Boolean,
                 IsNotActive As Boolean) As CacheItem

      Dim oCacheItemLinq As New CacheItem(TaxReturnID) With {
        .IsActive = IsActive,
        .IsNotActive = IsNotActive
      }
      With oCacheItemLinq
        .CacheItemID = Me.CacheItemID
        .CacheExpiryMins = Me.CacheExpiryMins
        .ExpiryDateTime = Me.ExpiryDateTime
        .ProcName = Me.ProcName
        .RootName = Me.RootName
        .RootDisplayName = Me.RootDisplayName
        .IsMaxRows = Me.IsMaxRows
      End With


      'now clause on call parameters

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A False flag lets every row through, and a True flag keeps only rows whose matching
          ' column is True. Example: IsActive True and IsNotActive False keep rows with ISACTIVE
          ' True whatever ISNOTACTIVE holds; with both flags True, both columns must be True.
          rows = (From row As DataRow In Me.MasterData Where _
                  (Not oCacheItemLinq.IsActive OrElse (oCacheItemLinq.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                  (Not oCacheItemLinq.IsNotActive OrElse (oCacheItemLinq.IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE)))
                  Select row)
          ' Materialising the query here runs it inside the Try, so a null or non-Boolean flag
          ' column value surfaces as the wrapped filtering exception.
          rows = rows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxEmployer_CodeGen", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone gives an empty
        ' table with the same columns.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          oCacheItemLinq.MasterData = rows.CopyToDataTable
        Else
          oCacheItemLinq.MasterData = Me.MasterData.Clone
        End If
      Else
        ' A full copy of the cached rows, so changes made by the caller don't reach the cache.
        oCacheItemLinq.MasterData = Me.MasterData.Copy
      End If
      Return oCacheItemLinq
    End Function

  End Class

  ''' <summary>
  ''' Column names of the procedure's result set; ApplyLinq reads ISACTIVE and ISNOTACTIVE.
  ''' </summary>
  Public Module Fields
    Public EMPLOYERNAME As String = "EMPLOYERNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TOWN As String = "TOWN"
    Public USDINCOMEAMT As String = "USDINCOMEAMT"
    Public WORKINGDAYS As String = "WORKINGDAYS"
    Public STREETADDRESS As String = "STREETADDRESS"
    Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
    Public POSTCODE As String = "POSTCODE"
    Public USSTATECODE As String = "USSTATECODE"
    Public ISUS As String = "ISUS"
    Public HASWORKINGDAYS As String = "HASWORKINGDAYS"
    Public TOTALBONUS_USDINCOMEAMT As String = "TOTALBONUS_USDINCOMEAMT"
    Public TOTALEMPLOYERHOUSINGVALUE_USDINCOMEAMT As String = "TOTALEMPLOYERHOUSINGVALUE_USDINCOMEAMT"
    Public TOTALENDOFSERVICEBENEFIT_USDINCOMEAMT As String = "TOTALENDOFSERVICEBENEFIT_USDINCOMEAMT"
    Public TOTALGROSSINCOMEORBASESALARY_USDINCOMEAMT As String = "TOTALGROSSINCOMEORBASESALARY_USDINCOMEAMT"
    Public TOTALHOMELEAVEFLIGHT_USDINCOMEAMT As String = "TOTALHOMELEAVEFLIGHT_USDINCOMEAMT"
    Public TOTALHOUSINGALLOWANCE_USDINCOMEAMT As String = "TOTALHOUSINGALLOWANCE_USDINCOMEAMT"
    Public TOTALMISC_USDINCOMEAMT As String = "TOTALMISC_USDINCOMEAMT"
    Public HASOTHERALLOWANCESANDREIMBURSEMENTS As String = "HASOTHERALLOWANCESANDREIMBURSEMENTS"
    Public HASENDOFSERVICEBENEFIT As String = "HASENDOFSERVICEBENEFIT"
    Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public TOTALTRAVELALLOWANCE_USDINCOMEAMT As String = "TOTALTRAVELALLOWANCE_USDINCOMEAMT"
    Public HASENDOFSERVICEBENEFITORSTOCKOPTION As String = "HASENDOFSERVICEBENEFITORSTOCKOPTION"
    Public HASSTOCKOPTION As String = "HASSTOCKOPTION"
    Public TOTALSTOCKOPTION_USDINCOMEAMT As String = "TOTALSTOCKOPTION_USDINCOMEAMT"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTACTIVE As String = "ISNOTACTIVE"
    Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
  End Module

End Namespace
