' Holds the cache key and query results for one tax-return HSA contribution lookup, and builds the
' stored-procedure parameter list from that key. ApplyLinq is the step that turns a cached item
' into a per-user result. It copies the descriptive fields and returns a new item whose MasterData
' is a new table: either a full copy, or only the rows the user's client IDs allow.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_HSAContribution

	Public Class CacheItem

#Region "auto-generated"

		Inherits Framework.CacheItem

		Property TaxReturnID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim ls As New List(Of SqlClient.SqlParameter)
				ls.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				Return ls
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim ls As New List(Of SqlClient.SqlParameter)
				ls.AddRange(SQLParameters)
				Return ls
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

		Public Function ApplyLinq(WebUID As Integer?) As CacheItem
			Dim ciReturn As CacheItem = New CacheItem(TaxReturnID)
			ciReturn.CacheItemID = CacheItemID
			ciReturn.CacheExpiryMins = CacheExpiryMins
			ciReturn.ExpiryDateTime = ExpiryDateTime
			ciReturn.ProcName = ProcName
			ciReturn.RootName = RootName
			ciReturn.RootDisplayName = RootDisplayName
			ciReturn.IsMaxRows = IsMaxRows

			Dim lsAllClientIDs As New List(Of Integer?)
			' Client IDs the user may see, read from row security and de-duplicated; the list
			' stays empty when no WebUID is given.
			If WebUID.HasValue Then lsAllClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

			If WebUID.HasValue Then
				Dim d As IEnumerable(Of DataRow)
				Try
					d = MasterData.AsEnumerable().Where(Function(row)
															If WebUID.HasValue Then
																' Rows with a null CLIENTID always pass. Other rows
																' pass only if their ID is in the user's list; for
																' example, the list {3,7} keeps client 7 and drops
																' client 5.
																If (row.Field(Of Integer?)(Fields.CLIENTID).HasValue) Then
																	Return lsAllClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
																End If
															End If
															Return True
														End Function).Select(Function(row) row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_HSAContribution", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so an empty result falls back to
				' Clone, which keeps the columns but no rows.
				If d IsNot Nothing AndAlso d.Count > 0 Then
					ciReturn.MasterData = d.CopyToDataTable
				Else
					ciReturn.MasterData = Me.MasterData.Clone
				End If
			Else
				ciReturn.MasterData = Me.MasterData.Copy
			End If

			Return ciReturn
		End Function
#End Region

	End Class

End Namespace
