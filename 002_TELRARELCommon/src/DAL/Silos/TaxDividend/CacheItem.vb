' Holds one cached TaxDividend query result, keyed by TaxDividendID. ApplyLinq builds a per-caller
' copy that keeps the cached metadata and, when a WebUID is given, only the rows whose client the
' user may see, so the cached table itself is not handed out.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxDividend

	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		Public Property TaxDividendID As Integer?

		''' <summary>
		''' Builds a new list on each read with a single Int input parameter; a Nothing ID is passed
		''' as it stands to CreateParameter.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					Helpers.ParameterHelper.CreateParameter("TaxDividendID", SqlDbType.Int, ParameterDirection.Input, TaxDividendID)
				}
			End Get
		End Property

		''' <summary>
		''' Holds only the SQL parameters, since this silo has no filter-only parameters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim L As New List(Of SqlClient.SqlParameter)
				L.AddRange(Me.SQLParameters)
				Return L
			End Get
		End Property

		Public Sub New()
			' no-op
		End Sub

		Public Sub New(
			TaxDividendID As Integer?
		)
			Me.TaxDividendID = TaxDividendID
		End Sub

		Public Function ApplyLinq(
			WebUID As Integer?
		) As CacheItem

			Dim Result As New CacheItem(
				Me.TaxDividendID
			)
			Result.CacheItemID = Me.CacheItemID
			Result.CacheExpiryMins = Me.CacheExpiryMins
			Result.ExpiryDateTime = Me.ExpiryDateTime
			Result.ProcName = Me.ProcName
			Result.RootName = Me.RootName
			Result.RootDisplayName = Me.RootDisplayName
			Result.IsMaxRows = Me.IsMaxRows

			Dim SecurityClientIDs As New List(Of Integer?)
			If WebUID IsNot Nothing Then
				' Collects the distinct CLIENTID values that RowSecurity.Get returns for this
				' WebUID.
				SecurityClientIDs = Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(Silos.RowSecurity.Fields.CLIENTID)
			End If

			' reset data based on any linq filtering
			If WebUID IsNot Nothing Then
				Dim L As IEnumerable(Of DataRow) = Nothing
				Try
					' Keeps a row if its CLIENTID is null or in the allowed list; with allowed IDs
					' {3, 7}, rows with CLIENTID 3, 5 and null keep 3 and null.
					L = (
					From row As DataRow In MasterData
					Where (
						If(WebUID Is Nothing, True, If(
						row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, SecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
						))
					)
					Select row)
				Catch ex As Exception
					Throw New Exception($"Linq filtering exception for TaxDividend", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so Clone is used to return an empty
				' table with the same columns.
				If L IsNot Nothing AndAlso L.Count > 0 Then
					Result.MasterData = L.CopyToDataTable()
				Else
					Result.MasterData = Me.MasterData.Clone
				End If
			Else
				' Copy gives the caller its own table, so edits do not change the cached
				' MasterData.
				Result.MasterData = Me.MasterData.Copy
			End If

			' return the result
			Return Result

		End Function

	End Class

End Namespace
