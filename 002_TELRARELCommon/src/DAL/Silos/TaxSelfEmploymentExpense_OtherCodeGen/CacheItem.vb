' Holds one cached result of usp_GetTaxSelfEmploymentExpense_OtherCodeGen and builds the filtered
' copy that callers receive. Only TaxReturnID goes to the procedure, through SQLParameters.
' TaxSelfEmploymentID is applied in memory by ApplyLinq.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Fields - Input(without Order) "


		Public Property TaxReturnID As Int32?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim _SQLParameters As New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter(
						"TaxReturnID" _
						, SqlDbType.Int _
						, ParameterDirection.Input _
						, TaxReturnID
					)
				}

				Return _SQLParameters
			End Get
		End Property

#End Region
#Region " Fields - Input(with Order) "

		Public Property TaxSelfEmploymentID As Int32?

		''' <summary>
		''' This list holds exactly two entries: the TaxSelfEmploymentID parameter followed by the
		''' one SQL parameter. ApplyLinq only checks that it is non-empty.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim _LinqParameters As New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter(
						"TaxSelfEmploymentID" _
						, SqlDbType.Int _
						, ParameterDirection.Input _
						, TaxSelfEmploymentID
					)
				}

				_LinqParameters.AddRange(SQLParameters)

				Return _LinqParameters
			End Get
		End Property

#End Region

		Public Sub New() : End Sub

    Public Sub New(ByVal TaxReturnID As Int32?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(
			ByVal TaxSelfEmploymentID As Int32?
		) As CacheItem

      ' The result is a new item carrying the cached metadata, and its table is a new DataTable,
      ' so the cached entry stays untouched.
      Dim filterCacheItem As New CacheItem(TaxReturnID) With {.TaxSelfEmploymentID = TaxSelfEmploymentID}
      filterCacheItem.CacheItemID = CacheItemID
      filterCacheItem.CacheExpiryMins = CacheExpiryMins
      filterCacheItem.ExpiryDateTime = ExpiryDateTime

      filterCacheItem.ProcName = ProcName
      filterCacheItem.RootName = RootName
      filterCacheItem.RootDisplayName = RootDisplayName

      filterCacheItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim query As IEnumerable(Of DataRow)

        Try
					' A Nothing filter keeps every row. Otherwise only rows whose
					' TAXSELFEMPLOYMENTID equals the filter are kept, so filter 7 over rows 7, 7
					' and 9 keeps two. A DBNull value compares as Nothing and is dropped. The
					' query is deferred and runs when Count is evaluated below.
					query = From row In MasterData
									Where filterCacheItem.TaxSelfEmploymentID Is Nothing OrElse filterCacheItem.TaxSelfEmploymentID = row.Field(Of Int32?)(Fields.TAXSELFEMPLOYMENTID)
									Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxSelfEmploymentExpense_OtherCodeGen", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies an
        ' empty table with the same columns.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          filterCacheItem.MasterData = query.CopyToDataTable
        Else
          filterCacheItem.MasterData = MasterData.Clone
        End If

      Else
        filterCacheItem.MasterData = MasterData.Copy
      End If


      Return filterCacheItem

    End Function

	End Class

End Namespace
