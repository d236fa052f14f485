' Holds one cached result of the stored procedure, keyed by TaxReturnID, and produces filtered
' copies of it for callers. SQLParameters builds the TaxReturnID input for the procedure call.
' LinqParameters puts IsActive in front of that input for the in-memory stage. ApplyLinq copies
' the key, expiry and naming properties into a new item and fills it with a new table built from
' MasterData, so filtering leaves the cached table unchanged.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxDependentProvider_TSJTypeCodeGen
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()
      ' basic constructor
    End Sub

    Public Sub New(
        TaxReturnID? As Integer
    )
      Me.TaxReturnID = TaxReturnID
    End Sub

    ' Filter by Parameters
    Public Property TaxReturnID() As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From
          {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
      End Get
    End Property

    ' Filter by Linq
    Public Property IsActive() As Boolean

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim olist As New List(Of SqlClient.SqlParameter) From
            {ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)}
        olist.AddRange(SQLParameters)
        Return olist
      End Get
    End Property

    Public Function ApplyLinq(
        IsActive As Boolean
    ) As CacheItem

      ' Apply Linq Filtering
      Dim newCacheItem As New CacheItem(TaxReturnID) With {
            .IsActive = IsActive,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' When IsActive is False every row is kept. When it is True, only rows whose ISACTIVE
          ' column is true are kept, so 5 rows with 2 active give 2. A DBNull in that column makes
          ' Field(Of Boolean) throw.
          rows = From row In MasterData
                  Where (Not newCacheItem.IsActive OrElse (newCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                  Select row
          ' Running the query here keeps evaluation errors inside this Try, so they get wrapped
          ' below.
          rows = rows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxDependentProvider_TSJTypeCodeGen", ex)
        End Try

        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          newCacheItem.MasterData = rows.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result falls back to a
          ' schema-only clone.
          newCacheItem.MasterData = MasterData.Clone
        End If
      Else
        newCacheItem.MasterData = MasterData.Copy
      End If
      Return newCacheItem

    End Function
  End Class
End Namespace
