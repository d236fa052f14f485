' Holds one cached TaxAlimony query result: the requested ID, which becomes the stored procedure's
' only parameter, plus the returned table. API.Get builds and caches these items. ApplyLinq hands
' callers a new item with the same metadata and a copy of the rows, filtered to the clients the
' web user may see.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxAlimony
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region "Parameters"

		Property TaxAlimonyID As Integer?

		'SQL Parameters
		ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				' The list is built fresh on every read, so each caller gets its own list.
				Return New List(Of SqlClient.SqlParameter) From {
					ParameterHelper.CreateParameter("TaxAlimonyID", SqlDbType.Int, ParameterDirection.Input, TaxAlimonyID)
				}
			End Get
		End Property

		'Linq Parameters
		ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim LinqParam As New List(Of SqlClient.SqlParameter)

				'These already exist as Linq's
				LinqParam.AddRange(SQLParameters)

				Return LinqParam
			End Get
		End Property

#End Region

#Region "New"

		Public Sub New()
		End Sub

		Public Sub New(TaxAlimonyID As Integer?)
			Me.TaxAlimonyID = TaxAlimonyID
		End Sub

#End Region

#Region "Apply Linq"

		Public Function ApplyLinq(WebUID As Integer?) As CacheItem

			' Parameters, QueryTimeout and MaxRows are not copied to the new item.
			Dim newCacheItem As New CacheItem(TaxAlimonyID)

			newCacheItem.CacheItemID = CacheItemID
			newCacheItem.CacheExpiryMins = CacheExpiryMins
			newCacheItem.ExpiryDateTime = ExpiryDateTime
			newCacheItem.ProcName = ProcName
			newCacheItem.RootName = RootName
			newCacheItem.RootDisplayName = RootDisplayName
			newCacheItem.IsMaxRows = IsMaxRows

			'--------- ROWSECURITY POPULATE ALLOWEDCLIENTS - START --------

			Dim allowedClients As New List(Of Integer?)

			If WebUID.HasValue Then
				allowedClients = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
			End If

			'--------- ROWSECURITY POPULATE ALLOWEDCLIENTS - END --------

			If WebUID.HasValue Then

				'If pre-filtering has occurred no point doing it again, must be Linq friendly

				Dim ResultSet As IEnumerable(Of DataRow)

				Try
					' Rows without a CLIENTID are always kept; other rows are kept only when their
					' client is in the user's allowed list.
					ResultSet = From row In MasterData
								Where (
									WebUID.HasValue = False OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse allowedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)) = True
								)
								Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxAlimony", ex)
				End Try

				If ResultSet IsNot Nothing AndAlso ResultSet.Count > 0 Then
					newCacheItem.MasterData = ResultSet.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so when nothing matches the
					' result is an empty table with the same columns.
					newCacheItem.MasterData = MasterData.Clone
				End If

			Else
				' Without a user, all rows are returned in a copy, leaving the cached table
				' untouched.
				newCacheItem.MasterData = MasterData.Copy()
			End If

			Return newCacheItem

		End Function

#End Region

	End Class

End Namespace
