Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHClientExportLog

Public Class API

	Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

	''' <summary>
	''' The data cache for the CCHClientExportLog.Get method
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

	''' <summary>
	''' Indexed access to the Cache
	''' </summary>
	''' <param name="id">Cache Item ID</param>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one item carries the ID. Two items sharing an ID also give
			' False.
			Dim matchingItem = CacheItemList.Where(Function(item) item.CacheItemID = id)
			Return matchingItem.Count = 1
		End Get
	End Property

	''' <summary>
	''' The name of the cache
	''' </summary>
	Friend Property CacheName As String = "CCHClientExportLog"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Get CCHClientExportLog
	''' </summary>
	''' <param name="ClientExportStatusID">Client Export Status ID</param>
	''' <param name="DateFrom">Date From</param>
	''' <param name="DateTo">Date To</param>
	''' <param name="DBSearchText">DB Search Text</param>
	''' <returns>CacheItem</returns>
	Public Function [Get](
	 Optional ClientExportStatusID As Integer? = Nothing,
	 Optional DateFrom As Date? = Nothing,
	 Optional DateTo As Date? = Nothing,
	 Optional DBSearchText As String = Nothing
	) As CacheItem
		Dim RetCacheItem As New CacheItem(ClientExportStatusID, DateFrom, DateTo, DBSearchText)
		RetCacheItem.ProcName = "usp_GetCCHClientExportLog"
		RetCacheItem.RootName = "CCHClientExportLog"
		RetCacheItem.RootDisplayName = "CCHClientExportLog"
		Dim ErrorMessage As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try

			'1. Before we do anything - CLEAR ALL DEAD ITEMS out of the cache
			For n = 1 To CacheItemList.Count
				' Expired items are removed first so the search below can never return stale data.
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			'2. Loop through the cache and get the record by SP Parameters; use the latest one
			For Each cacheSearchItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' A row-limited item holds only the first MaxRows rows, so it may serve only a
				' request with the same four values. Filtering its partial data for another status
				' could miss rows.
				If cacheSearchItem.IsMaxRows Then
					'		Copy the matched item
					If GeneralHelpers.ExactMatch(cacheSearchItem.ClientExportStatusID, ClientExportStatusID) _
					 AndAlso GeneralHelpers.ExactMatch(cacheSearchItem.DateFrom, DateFrom) _
					 AndAlso GeneralHelpers.ExactMatch(cacheSearchItem.DateTo, DateTo) _
					 AndAlso GeneralHelpers.ExactMatch(cacheSearchItem.DBSearchText, DBSearchText) Then
						RetCacheItem = cacheSearchItem
						Exit For
					End If
				Else
					'		Copy the matched item (a cached item without a status covers every status)
					If cacheSearchItem.ClientExportStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheSearchItem.ClientExportStatusID, ClientExportStatusID) Then
						' Search text uses VB string equality here, so Nothing and an empty string
						' count as the same search.
						If GeneralHelpers.ExactMatch(cacheSearchItem.DateFrom, DateFrom) _
						  AndAlso GeneralHelpers.ExactMatch(cacheSearchItem.DateTo, DateTo) _
						  AndAlso cacheSearchItem.DBSearchText = DBSearchText Then
							RetCacheItem = cacheSearchItem
							Exit For
						End If
					End If
				End If
			Next

			'3. If no cached data was found, go to the Database
			If RetCacheItem.MasterData Is Nothing Then
				'4.1. STORED PROCEDURE - create a new cache item with it's new unique ID
				RetCacheItem.CacheItemID = Date.Now.Ticks
				RetCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCCHClientExportLog)
				RetCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCCHClientExportLog)
				RetCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCCHClientExportLog)

				Dim conn As New Connection
				Dim cmd As SqlCommand
				Dim DA As New SqlDataAdapter
				Dim DT As New System.Data.DataTable
				Dim cacheId As Long = Date.Now.Ticks
				RetCacheItem.Parameters = RetCacheItem.SQLParameters
				Try
					RENNONOR.ShowDALHourGlass?.Invoke()
					'Create a new connection (conn.Conn)
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
					 .Connection = conn.Conn,
					 .CommandType = System.Data.CommandType.StoredProcedure,
					 .CommandTimeout = RetCacheItem.QueryTimeout,
					 .CommandText = RetCacheItem.ProcName
					}
					'Add the input parameters (CAN BE NONE)
					cmd.Parameters.AddRange(RetCacheItem.SQLParameters.ToArray)

					DA.SelectCommand = cmd

					DT.BeginLoadData()
					DA.Fill(DT)
					DT.EndLoadData()

					'Check whether more than the maximum number of rows was returned
					If DT.Rows.Count > RetCacheItem.MaxRows Then
						'strip the number back down to max rows
						RetCacheItem.IsMaxRows = True
						' Example: with MaxRows 500 and 750 rows fetched, the first 500 are kept
						' and IsMaxRows is set. If MaxRows is Nothing, the comparison above is not
						' True and nothing is trimmed.
						DT = DT.AsEnumerable().Take(RetCacheItem.MaxRows.Value).CopyToDataTable
					End If

					'Cache the data (if we get here)
					RetCacheItem.MasterData = DT
					' Only a fully loaded table reaches the cache. Any exception skips this line,
					' so a failed fetch is never cached.
					CacheItemList.Add(RetCacheItem)
					RetCacheItem.Finalise(ErrorMessage, cacheId, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					RetCacheItem.Finalise(ErrorMessage, cacheId, Nothing, Nothing, ex, False)
				Catch ex As Exception
					RetCacheItem.Finalise(ErrorMessage, cacheId, Nothing, ex, Nothing, False)
				Finally
					'Close the connection
					If Not conn Is Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
					DA.Dispose()
				End Try

				'5. If it failed, return the RetCacheItem here
				If Not RetCacheItem.Success Then
					' A failed item is returned without filtering, so callers must check Success
					' before reading MasterData.
					Return RetCacheItem
				End If
			End If

			'6. Otherwise apply the Linq filtering
			If RetCacheItem.IsMaxRows Then
				' The handler receives the unfiltered item, for fresh and cached results alike.
				RENNONOR.HandleDALIsMaxRows?.Invoke(RetCacheItem)
			End If
			' ApplyLinq returns a separate table, so callers can change the result without
			' touching the cached copy. It also narrows an all-status item to the requested
			' status.
			Return RetCacheItem.ApplyLinq(
				ClientExportStatusID
			)
		Finally
			' This runs on every exit, including cache hits and failures.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Saves CCHClientExportLog
	''' </summary>
	''' <param name="ClientExportLogID">Client Export Log ID</param>
	''' <param name="ClientID">Client ID</param>
	''' <param name="ClientRef">Client Ref</param>
	''' <returns>ProcResult</returns>
	Public Function Save(
	 ClientExportLogID As Integer?,
	 ClientID As Integer?,
	 ClientRef As String
	) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim ErrorMessage As String = Nothing
		Dim retProcResult As ProcResult

		RENNONOR.LastActivityDateTime = Date.Now

		Try
			' InputOutput lets the procedure send back the saved key, which is read after the
			' call.
			parameters.Add(ParameterHelper.CreateParameter("ClientExportLogID", SqlDbType.Int, ParameterDirection.InputOutput, ClientExportLogID))
			parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			parameters.Add(ParameterHelper.CreateParameter("ClientRef", SqlDbType.VarChar, ParameterDirection.Input, ClientRef))


			'1. Set up the final procResult based on the SP being called
			retProcResult = New ProcResult With {
				.ProcName = "usp_SaveCCHClientExportLog",
				.RootName = "CCHClientExportLog",
				.Parameters = parameters,
				.ProcType = ProcType.SAVE
			}

			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim cmd As SqlCommand
			Dim cacheId As Long = Date.Now.Ticks
			Try
				'2. Create a new connection (conn.Conn)
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd = New SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = System.Data.CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveCCHClientExportLog),
					.CommandText = retProcResult.ProcName
				}
				'3. Add the input parameters from the new procResult
				cmd.Parameters.AddRange(parameters.ToArray)

				'3.2. Execute the stored procs
				cmd.ExecuteNonQuery()

				'3.3. Return the saved Primary Key
				If cmd.Parameters("@ClientExportLogID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ClientExportLogID")
				End If
				retProcResult.ReturnValue = DirectCast(cmd.Parameters("@ClientExportLogID").Value, Integer?)

				retProcResult.Finalise(ErrorMessage, cacheId, Nothing, Nothing, Nothing, False)

			Catch ex As SqlException
				retProcResult.Finalise(ErrorMessage, cacheId, Nothing, Nothing, ex, False)
			Catch ex As Exception
				retProcResult.Finalise(ErrorMessage, cacheId, Nothing, ex, Nothing, False)
			Finally
				'Expire the relevant caches
				CacheExpiry.ExpireSaveRelatedCache()

				'Close the connection
				If Not conn Is Nothing Then
					conn.CloseConn()
				End If
				conn.Dispose()
			End Try

			'5. Return the new procResult
			Return retProcResult

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

End Namespace
