Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports System.Linq

Namespace DAL.Silos.TaxReturn_VirtualCurrency

 ''' <summary>
 ''' One cached result set for a single TaxReturnID. ApplyLinq gives each caller a filtered copy, so
 ''' the shared MasterData is left unchanged.
 ''' </summary>
 Public Class CacheItem : Inherits DAL.Framework.CacheItem

  Public Property TaxReturnID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
   Get
    Return New List(Of SqlParameter) From {CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
   End Get
  End Property

  ' all those members/properties that can be linq filtered must be added here
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
   Get
    Dim p As New List(Of SqlParameter)

    'make a copy as the base list cannot be changed as it is a shared object
    p.AddRange(SQLParameters)

    Return p
   End Get
  End Property

  Public Sub New()

  End Sub

  Public Sub New(ByVal TaxReturnID As Integer?)

   Me.TaxReturnID = TaxReturnID

  End Sub

  Public Overloads Function ApplyLinq(WebUID As Integer?) As CacheItem

   ' The copy keeps this item's TaxReturnID; only the row set can differ.
   Dim returnCacheItem As New CacheItem(TaxReturnID)

   'copy all properties not involved in filtering from this item to new item
   returnCacheItem.CacheItemID = CacheItemID
   returnCacheItem.CacheExpiryMins = CacheExpiryMins
   returnCacheItem.ExpiryDateTime = ExpiryDateTime
   returnCacheItem.ProcName = ProcName
   returnCacheItem.RootName = RootName
   returnCacheItem.RootDisplayName = RootDisplayName
   returnCacheItem.IsMaxRows = IsMaxRows

   'find out the distinct values of ClientID that the include row-security has for the WebUID
   Dim clientIDSecurity As New List(Of Integer?)
   ' Without a WebUID this list stays empty and is never consulted, because filtering only runs
   ' when WebUID has a value.
   If WebUID.HasValue Then clientIDSecurity = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

   'filter this cache item's master data into new cache item's master data
   If WebUID.HasValue Then
    Dim filteredRows As IEnumerable(Of DataRow)
    Try
     ' A row with a null CLIENTID is always kept; any other row is kept only if its client is in
     ' the user's row-security list. The query is lazy, so it runs at Count and again at
     ' CopyToDataTable.
     filteredRows = MasterData.AsEnumerable().Where(Function(row) Not WebUID.HasValue OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse clientIDSecurity.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))).Select(Function(row) row)
    Catch ex As Exception
     Throw New Exception("Linq filtering exception for TaxReturn_VirtualCurrency", ex)
    End Try
    ' CopyToDataTable throws on an empty sequence, so an empty result takes the Clone branch,
    ' which keeps the columns with no rows.
    If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
     'rows were successfully filtered
     returnCacheItem.MasterData = filteredRows.CopyToDataTable
    Else
     'no rows matched filter, so just create empty table same as MasterData
     returnCacheItem.MasterData = MasterData.Clone
    End If
   Else
    'no filter requested so just include a copy of all the rows
    returnCacheItem.MasterData = MasterData.Copy
   End If

   Return returnCacheItem

  End Function

 End Class

End Namespace
