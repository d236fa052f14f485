Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_EducationExpense
Partial Public Class CacheItem


	''' <summary>
	''' Returns a new CacheItem, so the cached item's MasterData is never filtered in place. Rows
	''' whose CLIENTID is null always pass the filter.
	''' </summary>
	Public Function ApplyLinq(WebUID As Integer?) As CacheItem

		' Copies the cache properties of this CacheItem to the newly declared CacheItem
		Dim ReturnValue As CacheItem = New CacheItem(TaxReturnID) With {
			.CacheItemID = CacheItemID,
			.CacheExpiryMins = CacheExpiryMins,
			.ExpiryDateTime = ExpiryDateTime,
			.ProcName = ProcName,
			.RootName = RootName,
			.RootDisplayName = RootDisplayName,
			.IsMaxRows = IsMaxRows
		}

		' Do the Linq stuff

			Dim lstCLIENTID As List(Of Integer?) = New List(Of Integer?)
				If WebUID.HasValue Then
					' The allowed client IDs are fetched once, before filtering, not once per row.
					lstCLIENTID = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
				End If

		If WebUID.HasValue Then

		Dim LinqResults As IEnumerable(Of DataRow) = Nothing
			Try
				' Filter the master data entries on the client row security
				LinqResults = From row In MasterData
							  Where
								  (If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, lstCLIENTID.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True))
							  Select row

			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxReturn_EducationExpense", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches this falls back
			' to Clone, which has the same columns and no rows.
			If LinqResults IsNot Nothing AndAlso LinqResults.Count > 0 Then
				ReturnValue.MasterData = LinqResults.CopyToDataTable()
			Else
				ReturnValue.MasterData = MasterData.Clone
			End If

			Else

				' No Linq rules, so just copy the whole master data
				ReturnValue.MasterData = MasterData.Copy
			End If

		' Return result of Linq filter operation
		Return ReturnValue
	End Function

End Class
End Namespace
