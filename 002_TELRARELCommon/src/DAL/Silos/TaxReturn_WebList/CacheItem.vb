Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports System.Linq

Namespace DAL.Silos.TaxReturn_WebList

 Public Class CacheExpiry

 End Class

 ''' <summary>
 ''' One cached list for a ClientID and open-only flag pair. API.Get reuses an item loaded with the
 ''' flag False for either flag, and ApplyLinq then narrows it by the flag that was requested.
 ''' </summary>
 Public Class CacheItem : Inherits DAL.Framework.CacheItem

  Public Property ClientID As Integer?
  Public Property TaxReturnStatusID_IsOpen As Boolean

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
   Get
    ' The same ClientID and flag pair is used to find a matching cache item in API.Get.
    Return New List(Of SqlParameter) From {
              CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
              CreateParameter("TaxReturnStatusID_IsOpen", SqlDbType.Bit, ParameterDirection.Input, TaxReturnStatusID_IsOpen)
    }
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

  Public Sub New(ByVal ClientID As Integer?, ByVal TaxReturnStatusID_IsOpen As Boolean)

   Me.ClientID = ClientID
   Me.TaxReturnStatusID_IsOpen = TaxReturnStatusID_IsOpen

  End Sub

  ''' <summary>
  ''' TaxReturnStatusID_IsOpen is the caller's requested flag, which can differ from the flag this
  ''' item was loaded with.
  ''' </summary>
  Public Overloads Function ApplyLinq(TaxReturnStatusID_IsOpen As Boolean, WebUID As Integer?) As CacheItem

   ' The copy then takes the requested flag, so the filter below uses that flag and not the flag
   ' the cached rows were loaded with.
   Dim returnCacheItem As New CacheItem(ClientID, Me.TaxReturnStatusID_IsOpen)

   'copy all properties not involved in filtering from this item to new item
   returnCacheItem.TaxReturnStatusID_IsOpen = TaxReturnStatusID_IsOpen
   returnCacheItem.CacheItemID = CacheItemID
   returnCacheItem.CacheExpiryMins = CacheExpiryMins
   returnCacheItem.ExpiryDateTime = ExpiryDateTime
   returnCacheItem.ProcName = ProcName
   returnCacheItem.RootName = RootName
   returnCacheItem.RootDisplayName = RootDisplayName
   returnCacheItem.IsMaxRows = IsMaxRows

   'find out the distinct values of ClientID that the include row-security has for the WebUID
   Dim clientIDSecurity As New List(Of Integer?)
   If WebUID.HasValue Then clientIDSecurity = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

   'filter this cache item's master data into new cache item's master data
   If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
    Dim filteredRows As IEnumerable(Of DataRow)
    Try
     ' A row passes if its CLIENTID is null or allowed for the WebUID and, when open-only was
     ' requested, its TAXRETURNSTATUSID_ISOPEN is true. That column must not be null in that case,
     ' because Field(Of Boolean) cannot read a null.
     filteredRows = MasterData.AsEnumerable().Where(Function(row) (Not WebUID.HasValue OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse clientIDSecurity.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) AndAlso
                                                                  (Not returnCacheItem.TaxReturnStatusID_IsOpen OrElse (returnCacheItem.TaxReturnStatusID_IsOpen AndAlso row.Field(Of Boolean)(Fields.TAXRETURNSTATUSID_ISOPEN)))).Select(Function(row) row)
     filteredRows = filteredRows.ToList()
    Catch ex As Exception
     Throw New Exception("Linq filtering exception for TaxReturn_WebList", ex)
    End Try
    ' CopyToDataTable throws on an empty sequence, so Clone supplies an empty table with the same
    ' columns.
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
