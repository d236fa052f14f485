' Holds one cached TaxHousehold_CodeGen result, keyed by a nullable TaxReturnID, and turns it into
' per-call views. Only the key feeds the stored-procedure parameter. IsAllSpouse and IsAllTaxPayer
' are applied only in memory by ApplyLinq, which copies the cache metadata to a new item and gives
' it its own table.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxHousehold_CodeGen
  Public Class CacheItem
    Inherits Common.DAL.Framework.CacheItem

    Property TaxReturnID As Integer?

    ' ReSharper disable once UnusedMember.Global
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
          }
      End Get
    End Property

    ''' <summary>
    ''' Filter flags set on the returned copy by ApplyLinq; they are not part of the cache key or
    ''' the query.
    ''' </summary>
    Public Property IsAllSpouse As Boolean
    Public Property IsAllTaxPayer As Boolean

    ''' <summary>
    ''' Lists both flag parameters followed by the TaxReturnID parameter, so it holds three entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim this As New List(Of SqlParameter) From {
          Common.DAL.Helpers.ParameterHelper.CreateParameter("IsAllSpouse", SqlDbType.Bit, ParameterDirection.Input, Me.IsAllSpouse),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("IsAllTaxPayer", SqlDbType.Bit, ParameterDirection.Input, Me.IsAllTaxPayer)
        }
        this.AddRange(SQLParameters)
        Return this
      End Get
    End Property


    Sub New()
    End Sub

    Sub New(ByVal TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub


    ' ReSharper disable once UnusedMember.Global
    Function ApplyLinq(ByVal IsAllSpouse As Boolean, ByVal IsAllTaxPayer As Boolean) As CacheItem
      Dim this As New CacheItem(TaxReturnID)
      this.IsAllSpouse = IsAllSpouse
      this.IsAllTaxPayer = IsAllTaxPayer

      this.CacheItemID = CacheItemID
      this.CacheExpiryMins = CacheExpiryMins
      this.ExpiryDateTime = ExpiryDateTime
      this.ProcName = ProcName
      this.RootName = RootName
      this.RootDisplayName = RootDisplayName
      this.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        'apply the linq select to the master data
        Dim linqData As IEnumerable(Of DataRow) = Nothing
        ' A set flag keeps only rows whose matching column is True, and the two conditions combine
        ' with And; for example, IsAllSpouse True with IsAllTaxPayer False keeps every ISALLSPOUSE
        ' row whatever its ISALLTAXPAYER.
        Try
          ' ReSharper disable once ReplaceWithSimplerStringReplace
          linqData = From row In MasterData
                     Where
                        (Not this.IsAllSpouse OrElse (this.IsAllSpouse AndAlso row.Field(Of Boolean)(Fields.ISALLSPOUSE) = True)) AndAlso
                        (Not this.IsAllTaxPayer OrElse (this.IsAllTaxPayer AndAlso row.Field(Of Boolean)(Fields.ISALLTAXPAYER) = True))
                     Select row
          ' Materialised here so errors raised while reading rows, such as a DBNull in a flag
          ' column read as Boolean, are wrapped by the Catch below.
          linqData = linqData.ToList()
        Catch ex As System.Exception
          Throw New System.Exception("Linq filtering exception for TaxHousehold_CodeGen", ex)
        End Try
        'take the filtered list
        If linqData IsNot Nothing AndAlso linqData.Count > 0 Then
          this.MasterData = linqData.CopyToDataTable
        Else
          ' CopyToDataTable cannot build from zero rows, so no match yields an empty clone with
          ' the cached schema.
          this.MasterData = Me.MasterData.Clone
        End If
      Else
        this.MasterData = MasterData.Copy
      End If

      Return this
    End Function

  End Class
End Namespace
