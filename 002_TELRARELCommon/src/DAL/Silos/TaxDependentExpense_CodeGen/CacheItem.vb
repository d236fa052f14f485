' Wraps a cached result table keyed by a tax return ID and adds an in-memory filter by dependent
' provider. SQLParameters builds the stored-procedure input from TaxReturnID, and LinqParameters
' puts a provider parameter ahead of it. ApplyLinq returns a new CacheItem that carries over the
' source's cache metadata and holds either the matching rows or a full copy of MasterData.
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports System
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data
Namespace DAL.Silos.TaxDependentExpense_CodeGen
Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

  Public Property TaxReturnID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From
        {
          CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)  
        }
    End Get
  End Property

  ''' <summary>
  ''' Only used for the in-memory row filter in ApplyLinq; it is not part of SQLParameters, so it
  ''' never reaches the stored procedure.
  ''' </summary>
  Public Property TaxDependentProviderID As Integer?

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim Params As New List(Of SqlClient.SqlParameter) From
        {
          CreateParameter("TaxDependentProviderID", SqlDbType.Int, ParameterDirection.Input, TaxDependentProviderID)  
        }
      Params.AddRange(SQLParameters)
      Return Params
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(
    TaxReturnID As Integer?
  )
    Me.TaxReturnID = TaxReturnID
  End Sub

  ''' <summary>
  ''' The caller's item is left unchanged: each branch assigns the filtered item a new DataTable
  ''' instead of sharing MasterData.
  ''' </summary>
  Public Function ApplyLinq(
      TaxDependentProviderID As Integer?
    ) As CacheItem

    ' Copying the cache ID, expiry and MaxRows flag lets the filtered item report the same cache
    ' entry as its source.
    Dim FilteredCacheItem As New CacheItem(TaxReturnID) With
          {
            .TaxDependentProviderID = TaxDependentProviderID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
          }

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      'Criteria was specified that requires the Linq filter to kick in
          Dim FilteredRows As IEnumerable(Of DataRow)
          Try
            ' A provider ID with no value matches every row. For example, with rows for providers
            ' 5 and 7, passing 7 keeps one row and passing Nothing keeps both.
            FilteredRows = From row In MasterData
                              Where Not FilteredCacheItem.TaxDependentProviderID.HasValue OrElse row.Field(Of Nullable(Of [Int32]))(Fields.TAXDEPENDENTPROVIDERID) = FilteredCacheItem.TaxDependentProviderID
                              Select row
          Catch ex As Exception
            Throw New Exception($"Linq filtering exception for {NameOf(TaxDependentExpense_CodeGen)}", ex)
          End Try
          ' CopyToDataTable throws on an empty sequence, so with no matches Clone returns a table
          ' with the same columns and no rows.
          If FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0 Then
            FilteredCacheItem.MasterData = FilteredRows.CopyToDataTable
          Else
            FilteredCacheItem.MasterData = MasterData.Clone
          End If
    Else
      'No linq filter applied, just return the whole Master table
          FilteredCacheItem.MasterData = MasterData.Copy
    End If

    Return FilteredCacheItem

  End Function

End Class
End Namespace
