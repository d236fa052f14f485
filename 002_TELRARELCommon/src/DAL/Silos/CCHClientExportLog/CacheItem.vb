' Holds one cached result of usp_GetCCHClientExportLog with the four inputs that produced it.
' API.Get builds one from its arguments, sends SQLParameters to the procedure, caches the filled
' item, and returns what ApplyLinq gives: a separate item whose rows are narrowed to the requested
' status. API.Get compares the four input properties to decide whether a cached item can serve a
' request.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CCHClientExportLog

Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem

	''' <summary>
	''' The parameters that match the Stored Procedure
	''' </summary>

	Public Property ClientExportStatusID As Integer?
	Public Property DateFrom As Date?
	Public Property DateTo As Date?
	Public Property DBSearchText As String

	''' <summary>
	''' Get the Stored Procedure parameters
	''' </summary>
	Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' Builds a new list on every read, with the four inputs in a fixed order; API.Get
			' reads it twice, once for Parameters and once for the command.
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("ClientExportStatusID", SqlDbType.Int, ParameterDirection.Input, ClientExportStatusID),
				ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
				ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
				ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText)
			}
		End Get
	End Property

	''' <summary>
	''' Copy of the parameters used for the Linq filtering
	''' </summary>
	''' <returns>List of SqlParameter</returns>
	Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim RetSQLParameters As New List(Of SqlParameter)
			RetSQLParameters.AddRange(SQLParameters)
			Return RetSQLParameters
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ClientExportStatusID As Integer?, DateFrom As Date?, DateTo As Date?, DBSearchText As String)
		Me.ClientExportStatusID = ClientExportStatusID
		Me.DateFrom = DateFrom
		Me.DateTo = DateTo
		Me.DBSearchText = DBSearchText
	End Sub

	Public Function ApplyLinq(
	 ClientExportStatusID As Integer?
	) As CacheItem
		' Starts from the cached item's inputs, then swaps in the requested status. For example, a
		' cached item fetched with no status and a request for status 3 gives an item whose
		' ClientExportStatusID is 3.
		Dim RetCacheItem As New CacheItem(Me.ClientExportStatusID, DateFrom, DateTo, DBSearchText)
		RetCacheItem.ClientExportStatusID = ClientExportStatusID
		RetCacheItem.CacheItemID = Me.CacheItemID
		RetCacheItem.CacheExpiryMins = Me.CacheExpiryMins
		RetCacheItem.ExpiryDateTime = ExpiryDateTime
		RetCacheItem.ProcName = ProcName
		RetCacheItem.RootName = RootName
		RetCacheItem.RootDisplayName = RootDisplayName
		RetCacheItem.IsMaxRows = IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			'There is actual filtering to apply
			Dim transformedRows As IEnumerable(Of DataRow)
			Try
				' A null requested status keeps every row. Otherwise a row is kept only when its
				' status equals the request. A DBNull status compares as Nothing, which Where
				' treats as False, so that row is dropped.
				transformedRows = Me.MasterData.AsEnumerable() _
					.Where(Function(row) RetCacheItem.ClientExportStatusID Is Nothing _
						OrElse row.Field(Of Integer?)(Fields.CLIENTEXPORTSTATUSID) = RetCacheItem.ClientExportStatusID
					) _
					.Select(Function(row) row)
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for CCHClientExportLog", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, a schema-only
			' Clone keeps the columns.
			If transformedRows Is Nothing OrElse transformedRows.Count = 0 Then
				'If no rows exist add the original columns back with no rows
				RetCacheItem.MasterData = Me.MasterData.Clone()
			Else
				'Otherwise add the filtered rows
				RetCacheItem.MasterData = transformedRows.CopyToDataTable()
			End If
		Else
			'There is no filtering to apply
			RetCacheItem.MasterData = Me.MasterData.Copy()
		End If

		' Each branch gives the returned item its own DataTable, so callers can change its rows
		' without touching the cached copy.
		Return RetCacheItem
	End Function

End Class

End Namespace
