' Returns client list rows for optional filters, reusing a cached result when one can answer the
' request and otherwise running the stored procedure and caching the fetched table. Get purges
' expired entries, searches the rest newest first, fetches on a miss, and caches the item only
' when the fetch succeeds. Each successful result goes through CacheItem.ApplyLinq, so callers
' receive a filtered copy rather than the cached table.
Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Data
Imports System.ComponentModel
Imports System.Security
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Client_List

Public Class API

	Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

#Region "Cache Management"

	''' <summary>
	''' Cached results shared by every Get call on this instance, held in a thread-safe blocking
	''' collection.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "Client_List"

	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one cached entry carries this ID; zero or duplicate matches
			' give False.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)

		_appDbCredentials = appDbCredentials

	End Sub

#Region "Public Get Functions"

	Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal AdminUID As Integer? = Nothing, Optional ByVal AffiliationID As Integer? = Nothing, Optional ByVal OfficeID As Integer? = Nothing, Optional ByVal SalesPersonUID As Integer? = Nothing, Optional ByVal TaxContactUID As Integer? = Nothing, Optional ByVal IsActive As Boolean = False) As CacheItem

		Dim item As New CacheItem(DBSearchText, AdminUID, AffiliationID, OfficeID, SalesPersonUID, TaxContactUID, IsActive)
		item.ProcName = "usp_GetClient_List"
		item.RootName = "Client_List"
		item.RootDisplayName = "Client_List"

		Dim ParentName As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now

		Try

			' Rotates through the collection once: each entry is taken and re-added only if still
			' unexpired, so expired results are dropped before matching.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Latest expiry first, so the most recent suitable entry wins.
			For Each _item In (From cacheEntry In CacheItemList Order By cacheEntry.ExpiryDateTime Descending)

				' A truncated result lacks rows beyond the limit, so it can serve only a request
				' with identical filters.
				If _item.IsMaxRows Then
					If Not ExactMatch(_item.DBSearchText, DBSearchText) OrElse Not ExactMatch(_item.AdminUID, AdminUID) OrElse Not ExactMatch(_item.AffiliationID, AffiliationID) OrElse Not ExactMatch(_item.OfficeID, OfficeID) OrElse Not ExactMatch(_item.SalesPersonUID, SalesPersonUID) OrElse Not ExactMatch(_item.TaxContactUID, TaxContactUID) OrElse Not ExactMatch(_item.IsActive, IsActive) Then
						Continue For
					End If
					item = _item
					Exit For
				End If

				' A complete result can serve a narrower request: a filter it left unset matches
				' anything, a set one must equal the request, and ApplyLinq later trims the rows.
				' E.g. cached OfficeID unset serves OfficeID 7; cached IsActive True rejects a
				' request with False.
				If _item.DBSearchText = DBSearchText Then
					If Not _item.AdminUID.HasValue OrElse ExactMatch(_item.AdminUID, AdminUID) Then
						If Not _item.AffiliationID.HasValue OrElse ExactMatch(_item.AffiliationID, AffiliationID) Then
							If Not _item.OfficeID.HasValue OrElse ExactMatch(_item.OfficeID, OfficeID) Then
								If Not _item.SalesPersonUID.HasValue OrElse ExactMatch(_item.SalesPersonUID, SalesPersonUID) Then
									If Not _item.TaxContactUID.HasValue OrElse ExactMatch(_item.TaxContactUID, TaxContactUID) Then
										If Not _item.IsActive OrElse _item.IsActive = IsActive Then
											item = _item
											Exit For
										End If
									End If
								End If
							End If
						End If
					End If
				End If

			Next

			' A newly built item has no data, so this marks a cache miss.
			If item.MasterData Is Nothing Then

				' Set basic properties
				item.CacheItemID = Date.Now.Ticks
				item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_List)
				item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_List)
				item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_List)

				' Database fetch new data
				' create the connection
				Dim DBConnection As New TELRAREL.Common.DAL.Framework.Connection
				Dim SQLCmd As SqlCommand
				Dim SQLAdapter As New SqlDataAdapter
				Dim SQLTable As New DataTable
				Dim cachItemID As Long = Date.Now.Ticks
				item.Parameters = item.SQLParameters

				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					' open the connection
					If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConnection.ConnectionError)

					' create the complete sql command
					SQLCmd = New SqlCommand(item.ProcName, DBConnection.Conn)
					SQLCmd.CommandType = CommandType.StoredProcedure
					SQLCmd.CommandTimeout = item.QueryTimeout
					' SQLParameters builds new parameter objects on each read, so these are not
					' shared with the list saved in item.Parameters.
					SQLCmd.Parameters.AddRange(item.SQLParameters.ToArray)
					SQLAdapter.SelectCommand = SQLCmd

					' populate data
					SQLTable.BeginLoadData()
					SQLAdapter.Fill(SQLTable)
					SQLTable.EndLoadData()

					' set data into cache item
					If SQLTable.Rows.Count > item.MaxRows Then
						item.IsMaxRows = True
						SQLTable = SQLTable.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable()
					End If
					item.MasterData = SQLTable

					' add into win item cache list
					CacheItemList.Add(item)

					' cache item final properties
					item.Finalise(ParentName, cachItemID, Nothing, Nothing, Nothing, False)

				Catch ex2 As SqlException ' database exception handling

					' cache item final properties
					item.Finalise(ParentName, cachItemID, Nothing, Nothing, ex2, False)

				Catch ex As Exception	 ' other exception handling

					' cache item final properties
					item.Finalise(ParentName, cachItemID, Nothing, ex, Nothing, False)

				Finally

					If DBConnection IsNot Nothing Then
						' close the connection
						DBConnection.CloseConn()
					End If
					DBConnection.Dispose()
					SQLAdapter.Dispose()

				End Try

				' check there was a good fetch
				If Not item.Success Then Return (item)

			End If

			' Raised for truncated results whether they came from the cache or a new fetch.
			If (item.IsMaxRows) Then
				TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
			End If
			Return (item.ApplyLinq(AdminUID, AffiliationID, OfficeID, SalesPersonUID, TaxContactUID, IsActive))

		Finally
			' Runs on every exit, including the early failure return, while the show call happens
			' only on a fetch.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class

End Namespace
