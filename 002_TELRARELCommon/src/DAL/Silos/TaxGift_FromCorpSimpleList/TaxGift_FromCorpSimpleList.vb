Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxGift_FromCorpSimpleList

  ' DOCUMENTATION::SHOW_BEGIN

  ' SUMMARY ::
  ' TaxGift_FromCorpSimpleList control file.
  ' This file holds all collection and row level properties used by TaxGift_FromCorpSimpleList functionality.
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

    ''' <summary>
    ''' This returns a new item and leaves the cached MasterData unfiltered, so one cached table can
    ''' serve every user. QueryTimeout, MaxRows and Parameters are not carried over to the new item.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim oCacheItem As New CacheItem([TaxReturnID]) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

      Dim listClients = New List(Of Integer?)
      ' The allowed clients are the distinct CLIENTID values from this user's row-security data.
      If WebUID IsNot Nothing Then listClients = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

      '/Must not get overwhelmed with the amount of filtering that could done by the following Linq but by remaining true to the Dal_Builder and working with
      '/Column names as defined in the database and remaining true to the SPROC naming, filtering will remain a 'simple' process that is easy to follow.
      If WebUID IsNot Nothing Then
        Dim oResults As IEnumerable(Of DataRow)
        Try
          ' Rows with no ClientID pass for every user. Other rows pass only when their client is
          ' in the list, so an empty list leaves only the rows with no ClientID. The query is
          ' deferred, so errors from Field surface at Count below, outside this Try.
          oResults = From row In Me.MasterData
                     Where If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, listClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                     Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxGift_FromCorpSimpleList", ex)
        End Try
        ' CopyToDataTable throws on an empty source, so zero matches fall through to Clone, which
        ' keeps the columns but no rows.
        If oResults IsNot Nothing AndAlso oResults.Count > 0 Then
          oCacheItem.MasterData = oResults.CopyToDataTable
        Else
          oCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        '/No row-security hence no linq requirement
        oCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return oCacheItem

    End Function

  End Class

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxGift_FromCorpSimpleList"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim oCacheItem As New CacheItem(TaxReturnID)

      '/param=(ProcName, RootName, RootDisplayName)
      oCacheItem.ProcName = "usp_GetTaxGift_FromCorpSimpleList"
      oCacheItem.RootName = "TaxGift_FromCorpSimpleList"
      oCacheItem.RootDisplayName = "TaxGift_FromCorpSimpleList"
      Dim strLoggedInUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        ' With row security on, a call without WebUID stops here before the cache or the database
        ' is touched.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          oCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return oCacheItem
        End If

        If WebUID IsNot Nothing Then
          Dim oUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed user lookup returns before the cache is read and carries the lookup's error
          ' message.
          If Not oUser.Success Then
            oCacheItem.Finalise(strLoggedInUserName, Nothing, oUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return oCacheItem
          End If
          ' The user name is set only when WebUID is given; otherwise Finalise receives Nothing.
          strLoggedInUserName = oUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        '/Clear cache of all expired caches
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        '/Get sorted cache for this DAL
        For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
          ' Cache entries match on TaxReturnID alone and not on WebUID, which is why per-user
          ' filtering happens after retrieval.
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

        If oCacheItem.MasterData Is Nothing Then

          '/Set Item cache properties
          oCacheItem.CacheItemID = DateTime.Now.Ticks
          oCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_FromCorpSimpleList)
          oCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_FromCorpSimpleList)
          oCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_FromCorpSimpleList)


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
            If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)

            oCommand = New SqlCommand With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oCacheItem.QueryTimeout, .CommandText = oCacheItem.ProcName}
            oCommand.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)

            oDataAdapter.SelectCommand = oCommand

            oDataTable.BeginLoadData()
            oDataAdapter.Fill(oDataTable)
            oDataTable.EndLoadData()

            '/Set IsMaxRows where applicable
            Dim dblRowCount = oDataTable.Rows.Count
            ' The flag reflects the unfiltered row count. After filtering, a user can see fewer
            ' than MaxRows rows while IsMaxRows is still True.
            Dim blnIsMaxRows = dblRowCount > oCacheItem.MaxRows
            If blnIsMaxRows Then
              oCacheItem.IsMaxRows = True
              oDataTable = (From row In oDataTable Take oCacheItem.MaxRows).CopyToDataTable
            End If

            oCacheItem.MasterData = oDataTable
            ' The table is cached before any row-security filtering, so it holds rows for all
            ' clients.
            Me.CacheItemList.Add(oCacheItem)
            oCacheItem.Finalise(strLoggedInUserName, ticksStart, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException

            oCacheItem.Finalise(strLoggedInUserName, ticksStart, Nothing, Nothing, ex, False)

          Catch ex As Exception

            oCacheItem.Finalise(strLoggedInUserName, ticksStart, Nothing, ex, Nothing, False)

          Finally
            If oConnection IsNot Nothing Then oConnection.CloseConn()
            oConnection.Dispose()
            oDataAdapter.Dispose()
          End Try

          ' A failed load returns unfiltered, since its MasterData was never set.
          If Not oCacheItem.Success Then Return oCacheItem

        End If

        If oCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)

        ' Filtering runs for both cache hits and fresh loads, so each caller gets a separate copy
        ' restricted to their own clients.
        Return oCacheItem.ApplyLinq(WebUID)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Module Fields

    '  [TaxGiftID]	[Int]          NOT NULL, -- primary key
    '  [TaxReturnID]	[Int]          NOT NULL, -- foreign key
    '  [GiftFullName]	[Varchar](101) NULL, -- sort
    '  [ClientID]	[Int]          NULL -- row security

    Public CLIENTID As String = "CLIENTID"
    Public GIFTFULLNAME As String = "GIFTFULLNAME"
    Public TAXGIFTID As String = "TAXGIFTID"
    Public TAXRETURNID As String = "TAXRETURNID"

  End Module

End Namespace
