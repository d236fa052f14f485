' Keeps the tax return ID that parameterises a cached query and produces per-user copies of the
' cached master data. ApplyLinq looks up the client IDs that row security allows for a web user,
' copies this item's cache settings into a new item and keeps only the master rows those clients
' may see. Without a web user ID it returns a full copy of the data instead.
#Region " Imports "

Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Helpers

Imports TELRAREL.Common.Helpers

#End Region

Namespace DAL.Silos.TaxReturn_MaritalStatus

#Region " Cache Item "

  Public Class CacheItem

    Inherits Framework.CacheItem

#Region " Public Properties "

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim items As New List(Of SqlParameter)
        ' Builds a new list on each read, with a single Int input parameter carrying TaxReturnID.
        items.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        Return items
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim items As New List(Of SqlParameter)
        items.AddRange(SQLParameters)
        Return items
      End Get
    End Property

#End Region

#Region " New "

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)

      Me.TaxReturnID = TaxReturnID

    End Sub

#End Region

#Region " Apply Linq "

    Public Function ApplyLinq(WebUID As Integer?) As [CacheItem]

      '  See if the data should be filtered

      Dim LookupClientIDs As New List(Of Integer?)
      If WebUID.HasValue Then
        ' Distinct CLIENTID values granted to this web user; the list stays empty when no user is
        ' given.
        LookupClientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.
                                  DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
      End If

      '  Create a clone (no data)

      '  Copy into it

      Dim item As New [CacheItem](TaxReturnID) With {
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
      }

      '  Linq data too

      If WebUID.HasValue Then

        Dim clients As IEnumerable(Of DataRow)

        Try

          ' Rows whose CLIENTID is null are always kept; with allowed IDs {5, 7}, a row with
          ' CLIENTID 7 stays, 9 is dropped and null stays.
          clients = From row In MasterData
                    Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, LookupClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                    Select row

        Catch ex As Exception

          Throw New Exception("Linq filtering exception for TaxReturn_MaritalStatus", ex)

        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows match, a schema-only clone
        ' stands in.
        If clients IsNot Nothing AndAlso clients.Count > 0 Then
          item.MasterData = clients.CopyToDataTable
        Else
          '  Return a shell definition with no data
          item.MasterData = MasterData.Clone
        End If

      Else

        '  No filter required

        item.MasterData = MasterData.Copy

      End If

      ' The returned item holds its own table (copy, clone or new table), separate from this
      ' instance's MasterData.
      Return item

    End Function

#End Region

  End Class

#End Region

End Namespace
