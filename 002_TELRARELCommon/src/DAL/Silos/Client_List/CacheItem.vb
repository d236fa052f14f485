' Holds one client list query: its filter values, the stored procedure parameters built from them,
' and the fetched rows inherited from the framework cache item. API.Get creates an item per
' request, fills MasterData on a cache miss and stores it; ApplyLinq then produces a new item
' carrying the caller's filters and only the matching rows, leaving the cached table unchanged.
Imports System.Data
Imports System.Security
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Client_List

Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"

	Public Property DBSearchText As String

	Public Property AdminUID As Integer?

	Public Property AffiliationID As Integer?

	Public Property OfficeID As Integer?

	Public Property SalesPersonUID As Integer?

	Public Property TaxContactUID As Integer?

	''' <summary>
	''' False means no active filter: it keeps every row in ApplyLinq, and in Get's cache search a
	''' cached False accepts any request; True keeps only active rows.
	''' </summary>
	Public Property IsActive As Boolean

	''' <summary>
	''' Rebuilt on every read, so each SqlCommand gets its own parameter objects; the names must
	''' match the stored procedure's parameters.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return (New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
				ParameterHelper.CreateParameter("AdminUID", SqlDbType.Int, ParameterDirection.Input, AdminUID),
				ParameterHelper.CreateParameter("AffiliationID", SqlDbType.Int, ParameterDirection.Input, AffiliationID),
				ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
				ParameterHelper.CreateParameter("SalesPersonUID", SqlDbType.Int, ParameterDirection.Input, SalesPersonUID),
				ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, TaxContactUID),
				ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
			})
		End Get
	End Property

	''' <summary>
	''' A separate list holding a fresh set of the same seven parameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim _SQLParameters As New List(Of SqlParameter)
			_SQLParameters.AddRange(SQLParameters)
			Return (_SQLParameters)
		End Get
	End Property

#End Region

#Region "Constructors"

	Public Sub New()

	End Sub

	Public Sub New(ByVal DBSearchText As String, ByVal AdminUID As Integer?, ByVal AffiliationID As Integer?, ByVal OfficeID As Integer?, ByVal SalesPersonUID As Integer?, ByVal TaxContactUID As Integer?, ByVal IsActive As Boolean)

		Me.DBSearchText = DBSearchText
		Me.AdminUID = AdminUID
		Me.AffiliationID = AffiliationID
		Me.OfficeID = OfficeID
		Me.SalesPersonUID = SalesPersonUID
		Me.TaxContactUID = TaxContactUID
		Me.IsActive = IsActive

	End Sub

	Public Function ApplyLinq(ByVal AdminUID As Integer?, ByVal AffiliationID As Integer?, ByVal OfficeID As Integer?, ByVal SalesPersonUID As Integer?, ByVal TaxContactUID As Integer?, ByVal IsActive As Boolean) As CacheItem

		' Filter values come from the caller, not from this cached item, while identity, expiry,
		' procedure and truncation details are copied from it.
		Dim results As CacheItem = New CacheItem(Me.DBSearchText, Me.AdminUID, Me.AffiliationID, Me.OfficeID, Me.SalesPersonUID, Me.TaxContactUID, Me.IsActive) With {
			.AdminUID = AdminUID,
			.AffiliationID = AffiliationID,
			.OfficeID = OfficeID,
			.SalesPersonUID = SalesPersonUID,
			.TaxContactUID = TaxContactUID,
			.IsActive = IsActive,
			.CacheItemID = Me.CacheItemID,
			.CacheExpiryMins = Me.CacheExpiryMins,
			.ExpiryDateTime = Me.ExpiryDateTime,
			.ProcName = Me.ProcName,
			.RootName = Me.RootName,
			.RootDisplayName = Me.RootDisplayName,
			.IsMaxRows = Me.IsMaxRows
		}

		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

			Dim results2 As IEnumerable(Of DataRow)
			Try
				' Each unset filter lets every row through; a set one keeps only rows whose column
				' equals it. E.g. OfficeID 7 with IsActive True keeps active rows in office 7.
				results2 = (From row In Me.MasterData
							Where (results.AdminUID Is Nothing OrElse row.Field(Of Nullable(Of Int32))(Fields.ADMINUID) = results.AdminUID) _
							AndAlso (results.AffiliationID Is Nothing OrElse row.Field(Of Nullable(Of Int32))(Fields.AFFILIATIONID) = results.AffiliationID) _
							AndAlso (results.OfficeID Is Nothing OrElse row.Field(Of Nullable(Of Int32))(Fields.OFFICEID) = results.OfficeID) _
							AndAlso (results.SalesPersonUID Is Nothing OrElse row.Field(Of Nullable(Of Int32))(Fields.SALESPERSONUID) = results.SalesPersonUID) _
							AndAlso (results.TaxContactUID Is Nothing OrElse row.Field(Of Nullable(Of Int32))(Fields.TAXCONTACTUID) = results.TaxContactUID) _
							AndAlso (Not results.IsActive OrElse results.IsActive = row.Field(Of Boolean)(Fields.ISACTIVE))
							Select row)
				' Forces the query to run here so cast or missing-column errors are wrapped by the
				' Catch below instead of surfacing later.
				results2 = results2.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for Client_List", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so no matches yields an empty clone
			' with the same columns.
			If Not results2 Is Nothing AndAlso results2.Count > 0 Then
				results.MasterData = results2.CopyToDataTable
			Else
				results.MasterData = Me.MasterData.Clone
			End If

		Else
			' Copy gives the caller its own table rather than the cached one.
			results.MasterData = Me.MasterData.Copy
		End If

		Return results

	End Function

#End Region

End Class

End Namespace
