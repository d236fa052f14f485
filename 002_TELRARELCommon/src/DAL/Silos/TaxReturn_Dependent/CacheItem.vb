' Caches one result set for the TaxReturn_Dependent silo, keyed by a single nullable TaxReturnID,
' and builds per-user views of it. SQLParameters turns the key into the stored-procedure parameter
' list. ApplyLinq copies the cache settings onto a new item and attaches a new MasterData table,
' filtered by row security or fully copied, so the cached table itself is never handed out.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_Dependent

  Public Class CacheItem
    Inherits Framework.CacheItem


#Region " Private Accessors "


#End Region

#Region " Public Accessors "

    Public Property TaxReturnID As Integer?

#End Region

    ' get sql parameter objects
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get
        ' A new list is built on every read, so each caller gets its own collection to attach to a
        ' command.
        Return New List(Of SqlClient.SqlParameter) From
        {
          DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim linqParams As New List(Of SqlClient.SqlParameter)
        linqParams.AddRange(SQLParameters)
        Return linqParams
      End Get
    End Property


#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Leaves this item untouched and returns a new one. Without a WebUID no security lookup is
    ''' made and the whole table is copied.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      ' copy the cache item settings
      Dim linqCacheItem As New CacheItem(TaxReturnID)
      linqCacheItem.CacheItemID = CacheItemID
      linqCacheItem.CacheExpiryMins = CacheExpiryMins
      linqCacheItem.ExpiryDateTime = ExpiryDateTime
      linqCacheItem.ProcName = ProcName
      linqCacheItem.RootName = RootName
      linqCacheItem.RootDisplayName = RootDisplayName
      linqCacheItem.IsMaxRows = IsMaxRows

      ' apply row level security
      ' ------------------------
      ' get a list of IDs using the WebUID - these IDs are from the row level security silo
      ' limit output to just these values
      Dim rowSecurityIDs As New List(Of Integer?)
      If WebUID.HasValue Then
        ' The allowed IDs are the distinct CLIENTID values from the user's row-security data.
        rowSecurityIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If

      ' apply row filtering
      If WebUID.HasValue Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' Keeps rows whose CLIENTID is null or in the allowed list. With allowed IDs {5, 7},
          ' rows with CLIENTID 5, 9 and null keep 5 and null.
          rows = From row In MasterData.AsEnumerable
                 Where (WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse rowSecurityIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                 Select row
        Catch e As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_Dependent", e)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when nothing passes the filter an empty
        ' Clone with the same columns is used instead.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          linqCacheItem.MasterData = rows.CopyToDataTable
        Else
          linqCacheItem.MasterData = MasterData.Clone
        End If
      Else
        linqCacheItem.MasterData = MasterData.Copy
      End If

      ' return new cache item
      ' ---------------------
      Return linqCacheItem

    End Function

#End Region

  End Class

End Namespace
