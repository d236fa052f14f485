' Carries the TaxReturnID key and its stored-procedure parameter for the simple-list silo, and
' shapes cached results for each caller. ApplyLinq copies the cache metadata onto a new item and
' gives it either a filtered table or a full copy of MasterData, so the cached table is never
' modified.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Generic

Namespace DAL.Silos.TaxGift_FromPersonSimpleList
Public Class CacheItem
  Inherits Framework.CacheItem

  Property TaxReturnID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
      TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim clientParams As New List(Of SqlParameter)
      clientParams.AddRange(SQLParameters)
      Return clientParams
    End Get
  End Property

  Sub New()
  End Sub

  Sub New(TaxReturnID As Integer?)
    Me.TaxReturnID = TaxReturnID
  End Sub

  Public Function ApplyLinq(WebUID As Integer?) As CacheItem
    ' Only the metadata listed here is carried over; MasterData is set below.
    Dim item As New CacheItem(TaxReturnID)
    item.CacheItemID = CacheItemID : item.CacheExpiryMins = CacheExpiryMins : item.ExpiryDateTime = ExpiryDateTime : item.ProcName = ProcName : item.RootName = RootName : item.RootDisplayName = RootDisplayName : item.IsMaxRows = IsMaxRows

    Dim clientIDs As New List(Of Integer?)

    ' The allowed client IDs are the CLIENTID values of the RowSecurity rows for this WebUID.
    If WebUID.HasValue Then clientIDs = RENNONOR.DataLayer.RowSecurity.Get(, WebUID, False, True).Data.DistinctValues(Of Integer?)(Silos.RowSecurity.Fields.CLIENTID)

    If WebUID.HasValue Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' Rows with no CLIENTID always pass, and the others pass only if their ID is allowed; with
        ' allowed IDs {3, 7}, rows with CLIENTID 3, 5 and null keep 3 and null.
        rows = MasterData.AsEnumerable.Where(Function(row As DataRow) If(WebUID.HasValue AndAlso Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)).Select(Function(row) row)
      Catch ex As Exception
        ' The error is wrapped with the silo name so the caller can tell which filter failed.
        Throw New Exception("Linq filtering exception for " & "TaxGift_FromPersonSimpleList", ex)
      End Try

      ' CopyToDataTable needs at least one row, so an empty result becomes Clone, an empty table
      ' with the same columns.
      If Not rows Is Nothing AndAlso rows.Count > 0 Then
        item.MasterData = rows.CopyToDataTable
      Else
        item.MasterData = MasterData.Clone
      End If
    Else
      ' Without a WebUID the caller gets a full Copy, so edits to it never reach the cached table.
      item.MasterData = MasterData.Copy
    End If

    Return item
  End Function

End Class
End Namespace
