' Keeps one cached result table for an optional TaxReturnID and gives callers per-user copies of
' it. SQLParameters builds the stored-procedure input from TaxReturnID each time it is read, and
' LinqParameters returns a second list holding the same parameters. ApplyLinq copies the item's
' metadata into a new CacheItem and attaches a filtered or full copy of MasterData, so the cached
' table itself is not handed to callers.
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_USProperty
	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		Public Property TaxReturnID As System.Nullable(Of Integer)

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
				DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result = New List(Of SqlClient.SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(TaxReturnID As System.Nullable(Of Integer))
			Me.TaxReturnID = TaxReturnID
		End Sub

		''' <summary>
		''' With a WebUID, a row is kept if its CLIENTID is null or is one of the user's
		''' row-security client IDs. When no rows match, Clone gives an empty table with the same
		''' columns, because CopyToDataTable throws on an empty sequence. Without a WebUID, the
		''' caller gets a full Copy.
		''' </summary>
		Public Function ApplyLinq(WebUID As Integer?) As CacheItem
			Dim result = New CacheItem(TaxReturnID) With {
				.CacheItemID = CacheItemID,
				.CacheExpiryMins = CacheExpiryMins,
				.ExpiryDateTime = ExpiryDateTime,
				.ProcName = ProcName,
				.RootName = RootName,
				.RootDisplayName = RootDisplayName,
				.IsMaxRows = IsMaxRows
			}

			Dim RowSecurityClientIDs = New List(Of Integer?)
			If WebUID.HasValue Then RowSecurityClientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)

			If WebUID.HasValue Then
				Dim SelectedRows As IEnumerable(Of DataRow)

				Try
					SelectedRows = MasterData.AsEnumerable.Where(Function(row As DataRow) (If(WebUID.HasValue, If(row.Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.CLIENTID) Is Nothing, True, RowSecurityClientIDs.Contains(row.Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.CLIENTID))), True))).Select(Function(row As DataRow) row)

				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_USProperty", ex)

				End Try

				If SelectedRows IsNot Nothing AndAlso SelectedRows.Count > 0 Then
					result.MasterData = SelectedRows.CopyToDataTable()

				Else
					result.MasterData = MasterData.Clone

				End If
			Else
				result.MasterData = MasterData.Copy

			End If
			Return result

		End Function

	End Class

End Namespace
