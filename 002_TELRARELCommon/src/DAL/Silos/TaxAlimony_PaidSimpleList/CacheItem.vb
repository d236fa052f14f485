Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAlimony_PaidSimpleList
	''' <summary>
	''' Cache entry for the paid-alimony list, keyed by a nullable TaxReturnID; ApplyLinq derives a
	''' per-user copy from it.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region " Properties "

		Public Property TaxReturnID As Integer?

#End Region

#Region " Sub New "

		Sub New()
			' Default constructor, to avoid invalid default constructor warning behaviour in calling code since we have a parameterized constructor
		End Sub

		Sub New(TaxReturnID As Integer?)

			Me.TaxReturnID = TaxReturnID

		End Sub

#End Region

#Region " Linq "

		''' <summary>
		''' Builds a new list on each read, passing TaxReturnID unchanged even when it has no value.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim x As New List(Of SqlParameter)
				x.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				Return x
			End Get
		End Property

		''' <summary>
		''' Returns a separate list holding the same parameters as SQLParameters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim x As New List(Of SqlParameter)
				x.AddRange(SQLParameters)
				Return x
			End Get
		End Property

		''' <summary>
		''' Returns a copy of this item that keeps its expiry and naming values, but whose
		''' MasterData holds only the rows this WebUID may see.
		''' </summary>
		Function ApplyLinq(WebUID As Integer?) As CacheItem

			Dim y As New CacheItem(TaxReturnID) With {
				.CacheItemID = Me.CacheItemID,
				.CacheExpiryMins = Me.CacheExpiryMins,
				.ExpiryDateTime = Me.ExpiryDateTime,
				.ProcName = Me.ProcName,
				.RootName = Me.RootName,
				.RootDisplayName = Me.RootDisplayName,
				.IsMaxRows = Me.IsMaxRows}

			Dim clientIDs As New List(Of Integer?)
			If WebUID.HasValue Then
				' Client IDs the user may access, taken as the distinct CLIENTID values of their
				' row-security data.
				clientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
			End If

			If WebUID.HasValue Then
				Dim d As IEnumerable(Of DataRow)
				Try
					' Rows with a null CLIENTID are always kept; for example, clientIDs {5, 9}
					' keeps rows 5, 9 and null, and drops 7.
					d = From row In MasterData
						Where (If(WebUID.HasValue, If( _
						row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True))
						Select row
				Catch ex As Exception
					Throw New Exception($"Linq filtering exception for TaxAlimony_PaidSimpleList", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so no match gives an empty clone
				' that keeps the columns.
				If d IsNot Nothing AndAlso d.Count > 0 Then
					y.MasterData = d.CopyToDataTable
				Else
					y.MasterData = MasterData.Clone
				End If
			Else
				y.MasterData = MasterData.Copy
			End If

			Return y

		End Function

#End Region

	End Class
End Namespace
