Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxPayment_USStateSimpleList

	''' <summary>
	''' Per-instance cache of results from usp_GetTaxPayment_USStateSimpleList, keyed by
	''' TaxReturnID, with expiry and a row limit.
	''' </summary>
	Public Class API

#Region "Declarations"

		Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

		''' <summary>
		''' Shared by every call on this instance, so one cached query serves all users; per-user
		''' filtering happens afterwards in ApplyLinq.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxPayment_USStateSimpleList"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this id.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Constructor"

		Public Sub New(appDbCredentials As AppDBCredentials)
			'
			' Constructor.
			'
			_appDbCredentials = appDbCredentials

		End Sub

#End Region

#Region "Internal methods"

#End Region

#Region "Public methods"

		''' <summary>
		''' Returns a per-user filtered copy of the cached result. The stored procedure runs only
		''' when no unexpired item matches TaxReturnID.
		''' </summary>
		Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

			'Create a new cache item object.
			Dim result As New CacheItem(TaxReturnID)
			result.ProcName = "usp_GetTaxPayment_USStateSimpleList"
			result.RootName = "TaxPayment_USStateSimpleList"
			result.RootDisplayName = "TaxPayment_USStateSimpleList"

			Dim username As String = Nothing
			' Set before any early return, so even refused calls count as activity.
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				'During the startup phase of the application (when the cache is being rebuilt if requested) we block calls here
				'as the security tables may not have been cached yet.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					' Refused without a query or cache lookup while row security is on and no user
					' is given.
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result
				End If

				'Get the username for logging
				If WebUID.HasValue Then
					Dim cacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If cacheItem.Success = False Then
						result.Finalise(username, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					' Assumes a successful lookup returns at least one row.
					username = cacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				'Remove all expired items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				'Find the one with the same SQL parameters that hasn't expired yet and has the most/some rows (or null)
				'depending on MaxRows. If missing then create a new one.
				For Each x As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					'Attempt to find item in cache
					If x.IsMaxRows Then
						' The list is ordered by expiry descending, so the newest unexpired match
						' wins.
						If GeneralHelpers.ExactMatch(x.TaxReturnID, TaxReturnID) Then
							result = x
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(x.TaxReturnID, TaxReturnID) Then
							result = x
							Exit For
						End If
					End If
				Next

				'Get data
				If result.MasterData Is Nothing Then

					'Cannot find a cache item, so run query and add to cache
					'Assign initial values to the cache entry
					result.CacheItemID = Now.Ticks
					' The same key selects timeout, expiry and row limit.
					result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_USStateSimpleList)
					result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_USStateSimpleList)
					result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_USStateSimpleList)
					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim table As New DataTable

					' Start time in ticks, passed to Finalise for the query duration.
					Dim queryStartDateTime As Long = DateTime.Now.Ticks

					'Set the parameters once to reduce garbage collection
					result.Parameters = result.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						' A failed open becomes an exception so the general Catch records it
						' through Finalise.
						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
						cmd.Parameters.AddRange(result.SQLParameters.ToArray)
						adapter.SelectCommand = cmd

						' Suspends notifications, index upkeep and constraint checks during Fill.
						table.BeginLoadData()
						adapter.Fill(table)
						table.EndLoadData()

						'Keep only the first MaxRows rows.
						If table.Rows.Count > result.MaxRows Then
							' Set only when rows were dropped. For example, with MaxRows 500 and
							' 620 rows returned, 500 are kept and the flag is set.
							result.IsMaxRows = True
							table = table.AsEnumerable.Take(result.MaxRows).CopyToDataTable
						End If

						'Assign the data.
						result.MasterData = table

						'Add the result of the stored procedure to the cache.
						CacheItemList.Add(result)

						'Show "completed" message to client
						result.Finalise(username, queryStartDateTime, Nothing, Nothing, Nothing, False)
					Catch ex As SqlException
						result.Finalise(username, queryStartDateTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						result.Finalise(username, queryStartDateTime, Nothing, ex, Nothing, False)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					'Return the error if the query failed.
					If result.Success = False Then
						' Nothing was added to the cache, so the next call queries again.
						Return result
					End If

				End If

				'Hit! So we found the data. Do we need to handle the user's MaxRows (i.e. warning if set)?
				If result.IsMaxRows Then
					' Runs only for truncated results, on cache hits as well as fresh queries.
					RENNONOR.HandleDALIsMaxRows?.Invoke(result)
				End If

				'Apply the linq expression and return result.
				Return result.ApplyLinq(WebUID)

			Finally
				' Runs on every exit, including the early returns.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

	End Class

End Namespace
