' Carries one TaxHousehold_SimpleList request keyed by TaxReturnID and turns a cached, unfiltered
' result into a per-user view. API.Get loads with SQLParameters, then calls ApplyLinq, which
' returns a new CacheItem with copied metadata and its own table.
Imports Microsoft.Data

Namespace DAL.Silos.TaxHousehold_SimpleList

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Parameters"

		Public Property TaxReturnID As Integer?

		''' <summary>
		''' Rebuilt on each read, so each command gets its own parameter objects, because an ADO.NET
		''' SqlParameter can belong to only one collection.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result As New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
				Return result
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result As New List(Of SqlClient.SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

#End Region

#Region "Methods"

		Public Function ApplyLinq(
			WebUID As Integer?
		) As CacheItem

			Dim result As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName,
				.RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}

			' Retrieve associated ClientIDs for passed WebUID (row security)

			Dim lstClientIDs As New List(Of Integer?)

			If WebUID.HasValue Then
				lstClientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
			End If

			If WebUID.HasValue Then

				Dim rows As IEnumerable(Of DataRow)
				Try
					' Rows with no CLIENTID stay visible; others need a listed client. Example:
					' list {5, 7} over rows with CLIENTID 5, 9 and Nothing keeps 5 and Nothing.
					rows = MasterData.AsEnumerable _
						.Where(Function(row) If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, lstClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))), True)) _
						.Select(Function(row) row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxHousehold_SimpleList", ex)
				End Try
				If rows IsNot Nothing AndAlso rows.Count > 0 Then
					result.MasterData = rows.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so no match gives a schema-only
					' clone.
					result.MasterData = MasterData.Clone
				End If
			Else
				' Without WebUID all rows are returned, copied so the caller cannot change the
				' cached table.
				result.MasterData = MasterData.Copy
			End If

			Return result

		End Function

#End Region

	End Class

End Namespace
