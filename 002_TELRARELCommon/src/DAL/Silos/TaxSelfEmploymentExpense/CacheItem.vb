' Holds a cached TaxSelfEmploymentExpense result table keyed by an optional
' TaxSelfEmploymentExpenseID, which SQLParameters passes to the stored procedure. ApplyLinq builds
' the view a caller gets: a new CacheItem with the same cache metadata, holding either a full copy
' of MasterData or, when a WebUID is given, only the rows its row security allows.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Framework
Imports System.Data.SqlDbType
Imports System.Data
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxSelfEmploymentExpense
Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

  ' Generic
  Public Property TaxSelfEmploymentExpenseID As Int32?

  ''' <summary>
  ''' Each read calls CreateParameter again and builds a new one-entry list from the current ID.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
            Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentExpenseID)
          }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim localParams As New List(Of SqlParameter)
      localParams.AddRange(SQLParameters)
      Return localParams
    End Get
  End Property
  Public Sub New()
  End Sub
  Public Sub New(TaxSelfEmploymentExpenseID As Int32?)
    Me.TaxSelfEmploymentExpenseID = TaxSelfEmploymentExpenseID
  End Sub

  ''' <summary>
  ''' Apply any LINQ filtering parameters to MasterData to provide a view to the consumer
  ''' </summary>
  ''' <param name="WebUID">Do not expect this to ever be a vantage point required while bound to Web.</param>
  Public Function ApplyLinq(WebUID As Int32?) As CacheItem

    ' Cache metadata is copied so the returned view reports the same identity, expiry and max-rows
    ' state as the cached item.
    Dim ci As New CacheItem(TaxSelfEmploymentExpenseID)
    ci.CacheItemID = CacheItemID
    ci.CacheExpiryMins = CacheExpiryMins
    ci.ExpiryDateTime = ExpiryDateTime
    ci.ProcName = ProcName
    ci.RootName = RootName
    ci.RootDisplayName = RootDisplayName
    ci.IsMaxRows = IsMaxRows

    ' Check for RowSecurity
    Dim WebUIDRowSecActive As Boolean = WebUID.HasValue
    Dim WebUIDSecurityClientIDs As New List(Of Int32?)

    ' The permitted client IDs are gathered once, without duplicates, before filtering, so each
    ' row needs only a Contains check.
    If WebUIDRowSecActive Then WebUIDSecurityClientIDs = GeneralHelpers.DistinctValues(Of Int32?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

    If WebUIDRowSecActive Then
      Dim filteredDT As IEnumerable(Of DataRow) = Nothing

      Try
        ' Rows with no CLIENTID always pass, and the others need a permitted client; for example,
        ' permitted {5, 7} keeps rows with 5 and null but drops 9.
        filteredDT =
            From row In MasterData.AsEnumerable()
            Where (Not row.Field(Of Int32?)(TaxSelfEmploymentExpense.Fields.CLIENTID).HasValue OrElse WebUIDSecurityClientIDs.Contains(row.Field(Of Int32?)(TaxSelfEmploymentExpense.Fields.CLIENTID)))
            Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxSelfEmploymentExpense", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches the caller gets
      ' Clone, an empty table with the same columns.
      If filteredDT IsNot Nothing AndAlso filteredDT.Count > 0 Then
        ci.MasterData = filteredDT.CopyToDataTable
      Else
        ci.MasterData = MasterData.Clone()
      End If
    Else
      ' Without a WebUID the caller gets Copy, a separate table with all rows, so changes to it do
      ' not reach the cached MasterData.
      ci.MasterData = MasterData.Copy()
    End If

    Return ci
  End Function

End Class
End Namespace
