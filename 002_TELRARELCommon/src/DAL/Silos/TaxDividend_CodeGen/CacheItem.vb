' Holds one cached TaxDividend_CodeGen result keyed by TaxReturnID. API.Get finds or fills such an
' item, then calls ApplyLinq, which returns a copy filtered by IsActive.
Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend_CodeGen

	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		Public Property TaxReturnID As Integer?
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property

		Public Property IsActive As Boolean

		''' <summary>
		''' Combines the filter-only IsActive flag with the TaxReturnID query parameter.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim L As New List(Of SqlClient.SqlParameter) From {
					Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
				}
				L.AddRange(Me.SQLParameters)
				Return L
			End Get
		End Property

		Public Sub New()
			' pass through
		End Sub

		Public Sub New(
			TaxReturnID As Integer?
		)
			Me.TaxReturnID = TaxReturnID
		End Sub

		Public Function ApplyLinq(
			IsActive As Boolean
		) As CacheItem

			Dim Result As New CacheItem(
				Me.TaxReturnID
			) With {.IsActive = IsActive}
			Result.CacheItemID = Me.CacheItemID
			Result.CacheExpiryMins = Me.CacheExpiryMins
			Result.ExpiryDateTime = Me.ExpiryDateTime
			Result.ProcName = Me.ProcName
			Result.RootName = Me.RootName
			Result.RootDisplayName = Me.RootDisplayName
			Result.IsMaxRows = Me.IsMaxRows

			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

				' reset data based on any linq filtering
				Dim L As IEnumerable(Of DataRow) = Nothing
				Try

					' With IsActive False every row passes; with True only rows whose ISACTIVE is
					' True, so rows True, False, True give two rows.
					L = (
						From row As DataRow In MasterData
						Where (
							Not Result.IsActive OrElse Result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)
						)
						Select row
					)
					' ToList runs the query inside the Try, so an error such as reading a null
					' ISACTIVE as Boolean is wrapped here.
					L = L.ToList()

				Catch ex As Exception
					Throw New Exception($"Linq filtering exception for TaxDividend_CodeGen", ex)
				End Try
				' An empty result becomes an empty clone, because CopyToDataTable throws on no
				' rows.
				If L IsNot Nothing AndAlso L.Count > 0 Then
					Result.MasterData = L.CopyToDataTable()
				Else
					Result.MasterData = Me.MasterData.Clone
				End If

			Else

				' just return all of the data
				Result.MasterData = Me.MasterData.Copy

			End If

			' return the result
			Return Result

		End Function

	End Class

End Namespace
