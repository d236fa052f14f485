' Holds cached TaxFBAR data keyed by an optional TaxFBARID, and builds the SQL parameter list that
' identifies that ID. ApplyLinq returns a new item that keeps this item's cache metadata. When a
' WebUID is given, its MasterData is limited to the rows the user may see under row security. The
' source item's MasterData is never modified; the result always gets its own table.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxFBAR
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	Public Property TaxFBARID As Integer?
	Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter("TaxFBARID", SqlDbType.Int, ParameterDirection.Input, TaxFBARID)
			}
		End Get
	End Property
	''' <summary>
	''' Starts from a new empty list and appends the single TaxFBARID parameter that SQLParameters
	''' builds on each read.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			Dim params = New List(Of SqlParameter) From {}
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New(TaxFBARID As Integer?)
		MyBase.New
		Me.TaxFBARID = TaxFBARID
	End Sub
	''' <summary>
	''' Builds a result item with the same ID and metadata. When WebUID is set, a row is kept if its
	''' CLIENTID is null or is among the user's client IDs, so with client IDs {3,5}, rows for 3 and
	''' null stay and a row for 7 is dropped.
	''' </summary>
	Public Function ApplyLinq(WebUID As Integer?) As CacheItem
		Dim result = New CacheItem(TaxFBARID) With {
			.CacheItemID = CacheItemID,
			.CacheExpiryMins = CacheExpiryMins,
			.ExpiryDateTime = ExpiryDateTime,
			.ProcName = ProcName,
			.RootName = RootName,
			.RootDisplayName = RootDisplayName,
			.IsMaxRows = IsMaxRows
		}

		Dim userClientIDs = New List(Of Integer?)
		If WebUID.HasValue Then
			userClientIDs = Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
		End If
		If WebUID.HasValue Then
			Dim q As IEnumerable(Of DataRow)
			Try
				q = From row In Me.MasterData
				Where (If(row.Field(Of Integer?)(fields.CLIENTID) IsNot Nothing, userClientIDs.Contains(row.Field(Of Integer?)(fields.CLIENTID)), True))
				Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxFBAR", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so when no rows match, Clone gives an
			' empty table with the same schema.
			If q IsNot Nothing AndAlso q.Count > 0 Then
				result.MasterData = q.CopyToDataTable
			Else
				result.MasterData = Me.MasterData.Clone()
			End If
		Else
			' With no WebUID there is no filtering, and the result gets a full copy of the data.
			result.MasterData = Me.MasterData.Copy()
		End If
		Return result
	End Function

End Class
End Namespace
