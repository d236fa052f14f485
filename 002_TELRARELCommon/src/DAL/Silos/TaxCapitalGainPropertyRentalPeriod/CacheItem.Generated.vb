Imports System.Data
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework.CacheCounterHelpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod
''' <summary>
''' Cache entry for one rental period ID, or for all periods when the ID is null.
''' </summary>
Public Class CacheItem
   Inherits TELRAREL.Common.DAL.Framework.CacheItem

   '---Root key parameters---
   Public Property TaxCapitalGainPropertyRentalPeriodID As Integer?
   '------------------------------------

   Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
         'If RootKey isn't set then reader is caching ALL articles (not the article for a set of RootKey parameters).
         'Therefore the API call to this reader should pass in null for all RootKey parameters (or pass nothing at all because null is implicit).
         Return New List(Of SqlParameter) From {
               CreateParameter("TaxCapitalGainPropertyRentalPeriodID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyRentalPeriodID)
            }
      End Get
   End Property

   Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
         Dim lst As New List(Of SqlParameter)
         lst.AddRange(SQLParameters) 'Shallow copy
         'If RootKey isn't set then reader is caching ALL articles (not the article for a set of RootKey parameters).
         'Therefore the API call to this reader should pass in null for all RootKey parameters (or pass nothing at all because null is implicit).
         '--------------------------------
         Return lst
      End Get
   End Property

   Public Sub New()
   End Sub

   Public Sub New(ByVal TaxCapitalGainPropertyRentalPeriodID As Integer?)
      Me.TaxCapitalGainPropertyRentalPeriodID = TaxCapitalGainPropertyRentalPeriodID
   End Sub

   Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
   
      ' The new item keeps the cache metadata but gets its own MasterData, so filtering never
      ' shrinks the rows held in the cache.
      Dim item As New CacheItem(TaxCapitalGainPropertyRentalPeriodID) With {
         .CacheItemID = CacheItemID,
         .CacheExpiryMins = CacheExpiryMins,
         .ExpiryDateTime = ExpiryDateTime,
         .ProcName = ProcName,
         .RootName = RootName,
         .RootDisplayName = RootDisplayName,
         .IsMaxRows = IsMaxRows
      }

      'ClientID row security
      Dim ClientIDValues As New List(Of Integer?)
      ' Client IDs the user may see. The list stays empty when WebUID is null, and then no
      ' filtering runs.
      If WebUID IsNot Nothing Then ClientIDValues = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID) 'ClientID row security

      'Linq filtering (users non-static info)
      If WebUID IsNot Nothing Then
         Dim filtered As IEnumerable(Of DataRow)
         Try
            ' Rows with a null CLIENTID are kept for every user. Other rows are kept only if their
            ' client is permitted; e.g. with permitted {5, 7}, rows with 5, 7 or null stay and 9
            ' is dropped.
            filtered = From row In MasterData
                       Where (WebUID Is Nothing OrElse If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, ClientIDValues.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                       Select row
         Catch ex As Exception
            Throw New Exception("Linq filtering exception for TaxCapitalGainPropertyRentalPeriod", ex)
         End Try
         ' CopyToDataTable throws on a sequence with no rows, so an empty result takes a
         ' schema-only Clone instead.
         If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
            item.MasterData = filtered.CopyToDataTable
         Else
            item.MasterData = MasterData.Clone
         End If
      Else
         ' With no user there is no filter, but callers still get a copy rather than the cached
         ' table.
         item.MasterData = MasterData.Copy
      End If

      Return item 'New-up a new object, as can't use original source object (the cached object), as it applies a LINQ filter to actually reduces the MasterData content/rows of the object!!!

   End Function

End Class
End Namespace
