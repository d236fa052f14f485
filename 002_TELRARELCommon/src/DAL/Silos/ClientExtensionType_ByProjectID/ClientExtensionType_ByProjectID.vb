' Fetches client extension types for one project through a stored procedure and caches each result
' in a BlockingCollection held by the API instance. Get first drops expired items, then reuses the
' newest cached item whose project filter matches. Only on a miss does it open a connection, fill
' a DataTable, cap it at MaxRows and add the item to the cache. Progress and row-limit notices go
' through optional RENNONOR callbacks, and the Finally runs the hourglass hide callback on every
' exit from the outer Try.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ClientExtensionType_ByProjectID
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ClientExtensionType_ByProjectID"

		''' <summary>
		''' True only when exactly one cached item has this id; ids are Date.Now.Ticks taken when
		''' the data was loaded.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item As CacheItem In CacheItemList
				        Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional ByVal FilterProjectID As Integer? = Nothing, Optional ByVal projectID As Integer? = Nothing) As CacheItem
			' Project.Details passes the project as projectID.
			If projectID.HasValue Then FilterProjectID = projectID
			' The new item doubles as the miss marker: its MasterData stays Nothing unless a
			' cached match replaces it below.
			Dim cacheItem As CacheItem = New CacheItem(FilterProjectID) With {.ProcName = "usp_GetClientExtensionType_ByProjectID", .RootName = "ClientExtensionType_ByProjectID", .RootDisplayName = "ClientExtensionType_ByProjectID"}
			Dim thisMethodName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now

			Try
				' Expire those cache items where appropriate
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' Each item is taken once and re-added only if unexpired, with the loop
					' bounded by the starting Count; for example, three items with one expired
					' leave two.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Firstly see if a cache item is already there and if it is return it as a priority - ensure we get the most recent cache item if there are more than 1
				For Each item As CacheItem In (From item1 As CacheItem In CacheItemList Order By item1.ExpiryDateTime Descending)
					' Both branches apply the same ExactMatch test, so IsMaxRows does not change
					' which item is chosen.
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.FilterProjectID, FilterProjectID) Then
							cacheItem = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.FilterProjectID, FilterProjectID) Then
							cacheItem = item
							Exit For
						End If
					End If
				Next

				' CacheItem not found so need to call DB to get the data
				If cacheItem.MasterData Is Nothing Then
					' A time-based id, later checked by CacheExists.
					cacheItem.CacheItemID = Date.Now.Ticks
					cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(QueryTimeouts.ClientExtensionType_ByProjectID_Get)
					cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(QueryTimeouts.ClientExtensionType_ByProjectID_Get)
					cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(QueryTimeouts.ClientExtensionType_ByProjectID_Get)
					Dim connection As New Connection
					Dim sqlDa As New SqlDataAdapter
					Dim masterDataTable As New DataTable
					Dim queryStarted As Long = Date.Now.Ticks
					cacheItem.Parameters = cacheItem.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open becomes a general Exception, so the catch below records it
						' through Finalise.
						If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(connection.ConnectionError)
						End If

						Dim sqlCmd As New SqlCommand With {
							.Connection = connection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = cacheItem.QueryTimeout,
							.CommandText = cacheItem.ProcName
						}

						sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
						sqlDa.SelectCommand = sqlCmd

						masterDataTable.BeginLoadData()
						sqlDa.Fill(masterDataTable)
						masterDataTable.EndLoadData()
						Dim lngTableRowCount As Integer = masterDataTable.Rows.Count

						' Rows above the limit are dropped and the item is flagged; for example,
						' MaxRows 500 with 620 fetched rows keeps the first 500.
						If lngTableRowCount > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							masterDataTable = masterDataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
						End If

						cacheItem.MasterData = masterDataTable
						CacheItemList.Add(cacheItem)
						cacheItem.Finalise(thisMethodName, queryStarted, Nothing, Nothing, Nothing, False)
					Catch ex As SqlException
						cacheItem.Finalise(thisMethodName, queryStarted, Nothing, Nothing, ex, False)
					Catch ex As Exception
						cacheItem.Finalise(thisMethodName, queryStarted, Nothing, ex, Nothing, False)
					Finally
						connection?.CloseConn()
						connection.Dispose()
						sqlDa.Dispose()
					End Try

					' A failed load returns here before the max-rows callback, and the outer
					' Finally still hides the hourglass.
					If Not cacheItem.Success Then
						Return cacheItem
					End If
				End If

				' Also runs for cache hits, because IsMaxRows stays set on the stored item.
				If cacheItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
				End If

				Return cacheItem
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class

	Public Class CacheExpiry
	End Class
End Namespace
