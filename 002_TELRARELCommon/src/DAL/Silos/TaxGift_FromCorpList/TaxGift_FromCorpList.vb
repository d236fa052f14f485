Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxGift_FromCorpList

  ' DOCUMENTATION::SHOW_BEGIN

  ' SUMMARY ::
  ' TaxGift_FromCorpList control file.
  ' This file holds all collection and row level properties used by TaxGift_FromCorpList functionality.
  ' Augment this file with all collection and row level properties used by any code.

  ' REMARKS ::
  ' This file should rarely need updating as the properties are established early in the projects life cycle.
  ' If however it is necessary to add a property here then please update both the VB and C# versions.

  ' DOCUMENTATION::SHOW_END

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Private _taxreturnid As Integer?
    Public Property [TaxReturnID]() As Integer?
      Get
        Return _taxreturnid
      End Get
      Set(ByVal value As Integer?)
        _taxreturnid = value
      End Set
    End Property

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, [TaxReturnID])
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        '///Override this property if you wish to add additional parameters not initially passed to the primary DAL
        Dim oL As New List(Of SqlParameter)
        oL.AddRange(Me.SQLParameters)
        Return oL
      End Get
    End Property

    Sub New()
      MyBase.New
    End Sub

    Sub New(TaxReturnID As Integer?)
      Me.New
      Me.[TaxReturnID] = TaxReturnID
    End Sub

  End Class

  ''' <summary>
  ''' Each API instance keeps its own cache. An entry is reused for the same TaxReturnID until its
  ''' ExpiryDateTime passes.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxGift_FromCorpList"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' This is True only when exactly one entry has this id. Two entries created in the same
        ' tick share an id, and for that id it reports False.
        Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

      Dim oCacheItem As New CacheItem(TaxReturnID)

      '/param=(ProcName, RootName, RootDisplayName)
      oCacheItem.ProcName = "usp_GetTaxGift_FromCorpList"
      oCacheItem.RootName = "TaxGift_FromCorpList"
      oCacheItem.RootDisplayName = "TaxGift_FromCorpList"
      Dim strLoggedInUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        '/Clear cache of all expired caches
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        '/Get sorted cache for this DAL
        For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
          ' Entries with the latest expiry are checked first, so the newest matching entry is
          ' reused. A truncated entry needs the same exact TaxReturnID match as any other entry.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              oCacheItem = item
              Exit For
            Else
              Continue For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              oCacheItem = item
              Exit For
            End If
          End If
        Next

        ' Only loaded items enter the cache, so a cache hit always has MasterData and skips the
        ' database.
        If oCacheItem.MasterData Is Nothing Then

          '/Set Item cache properties
          oCacheItem.CacheItemID = DateTime.Now.Ticks
          oCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_FromCorpList)
          oCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_FromCorpList)
          oCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_FromCorpList)


          '/Set-up db objects
          Dim oConnection As New Connection
          Dim oCommand As SqlCommand
          Dim oDataAdapter As New SqlDataAdapter
          Dim oDataTable As New DataTable
          Dim ticksStart As Long = DateTime.Now.Ticks
          oCacheItem.Parameters = oCacheItem.SQLParameters

          Try
            '/Execute 'Get' sproc for this DAL
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' OpenConn signals failure by returning False. Throwing here sends ConnectionError to
            ' the general catch and on to Finalise.
            If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)

            oCommand = New SqlCommand With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oCacheItem.QueryTimeout, .CommandText = oCacheItem.ProcName}
            ' SQLParameters builds a new list on each read, so these parameters come from a fresh
            ' CreateParameter call and not from the list held in Parameters.
            oCommand.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)

            oDataAdapter.SelectCommand = oCommand

            oDataTable.BeginLoadData()
            oDataAdapter.Fill(oDataTable)
            oDataTable.EndLoadData()

            '/Set IsMaxRows where applicable
            Dim dblRowCount = oDataTable.Rows.Count
            ' With MaxRows 500, a result of 501 rows is flagged and cut to the first 500, while
            ' exactly 500 rows is not flagged. A MaxRows of zero or less leaves Take empty, and
            ' CopyToDataTable throws on an empty source, so the load fails.
            Dim blnIsMaxRows = dblRowCount > oCacheItem.MaxRows
            If blnIsMaxRows Then
              oCacheItem.IsMaxRows = True
              oDataTable = (From row In oDataTable Take oCacheItem.MaxRows).CopyToDataTable
            End If

            oCacheItem.MasterData = oDataTable
            ' The item is cached only after MasterData is set, so a failed load is never cached.
            Me.CacheItemList.Add(oCacheItem)
            oCacheItem.Finalise(strLoggedInUserName, ticksStart, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException

            ' This catch must stay before the general one, because SqlException is passed in a
            ' different Finalise argument.
            oCacheItem.Finalise(strLoggedInUserName, ticksStart, Nothing, Nothing, ex, False)

          Catch ex As Exception

            oCacheItem.Finalise(strLoggedInUserName, ticksStart, Nothing, ex, Nothing, False)

          Finally
            If oConnection IsNot Nothing Then oConnection.CloseConn()
            oConnection.Dispose()
            oDataAdapter.Dispose()
          End Try

          If Not oCacheItem.Success Then Return oCacheItem

        End If

        ' This also runs on cache hits, so the handler fires each time a truncated entry is
        ' served.
        If oCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)

        Return oCacheItem

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Module Fields

    '	[TaxGiftID] [Int] NOT NULL, -- primary key
    '	[TaxReturnID] [Int] NOT NULL, -- foreign key
    '	[GiftDate] [Date] NULL, -- used for sorting
    '	[CurrencyCode] [Varchar] (5) NULL, -- sort secondary
    '	[GiftAmt] [Decimal] (28, 2) NULL, -- sort ternary
    '	[GiftDesc] [Varchar] (4000) NULL,
    '	[GiftToFromText] [Varchar] (500) NULL,
    '	[GiftReasonText] [Varchar] (500) NULL,
    '	[TSJTypeName] [Varchar] (50) NULL,
    '	[UsdGiftAmt] [Decimal] (28, 2) NULL,
    '	[CompositeExchangeRateDateText] [Varchar] (25) NULL

    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public GIFTAMT As String = "GIFTAMT"
    Public GIFTDATE As String = "GIFTDATE"
    Public GIFTDESC As String = "GIFTDESC"
    Public GIFTREASONTEXT As String = "GIFTREASONTEXT"
    Public GIFTTOFROMTEXT As String = "GIFTTOFROMTEXT"
    Public TAXGIFTID As String = "TAXGIFTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USDGIFTAMT As String = "USDGIFTAMT"
    Public COMPOSITEEXCHANGERATEDATETEXT As String = "COMPOSITEEXCHANGERATEDATETEXT"

  End Module

End Namespace
