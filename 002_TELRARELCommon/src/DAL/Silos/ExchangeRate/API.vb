' Reads, saves and deletes exchange rates through stored procedures, keeping read results in an
' in-memory cache held by each API instance. Get first drops expired cache entries, then looks for
' a cached entry it can reuse. Only on a miss does it open a connection, fill a DataTable, cap it
' at the configured row limit and add it to the cache. Successful reads are passed through
' ApplyLinq before being returned. Save and Delete run their procedures directly and call the
' related cache-expiry routine in their Finally blocks. Each public method stamps the activity
' time and brackets its work with the RENNONOR hourglass callbacks.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExchangeRate

	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

		''' <summary>
		''' Shared by every Get call on this instance; a BlockingCollection is backed by a FIFO
		''' ConcurrentQueue by default, which the expiry sweep in Get relies on.
		''' </summary>
		Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ExchangeRate"

		''' <summary>
		''' True only when exactly one cached entry has this ID, so duplicate IDs would also give
		''' False.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get

				Return (From item In CacheItemList
						Where item.CacheItemID = id).Count = 1

			End Get
		End Property

		Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)

			_appDbCredentials = appDbCredentials

		End Sub


		Public Function [Get](Optional CalendarYear? As Integer = Nothing, Optional CurrencyID? As Integer = Nothing, Optional LastUpdatedDateFrom? As Date = Nothing, Optional FilterExchangeRateSourceID? As Integer = Nothing) As CacheItem
			' This fresh item is kept only on a cache miss; a hit replaces it with the cached
			' entry.
			Dim item As New CacheItem(CalendarYear, CurrencyID, LastUpdatedDateFrom, FilterExchangeRateSourceID)
			item.ProcName = "usp_GetExchangeRate"
			item.RootName = "ExchangeRate"
			item.RootDisplayName = "ExchangeRate"

			Dim paramString As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now

			Try
				'remove expired items from cache
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Latest expiry first, so the most recently cached matching entry is the one
				' reused.
				For Each i In (From a In CacheItemList
							   Order By a.ExpiryDateTime Descending)
					' A truncated result may lack rows for other filters, so it can only be reused
					' for an identical request.
					If i.IsMaxRows Then
						'check if all search parameters match
						If GeneralHelpers.ExactMatch(i.CalendarYear, CalendarYear) AndAlso
						GeneralHelpers.ExactMatch(i.CurrencyID, CurrencyID) AndAlso
						GeneralHelpers.ExactMatch(i.LastUpdatedDateFrom, LastUpdatedDateFrom) AndAlso
						GeneralHelpers.ExactMatch(i.FilterExchangeRateSourceID, FilterExchangeRateSourceID) Then
							'this proc was flagged with IsMaxRows so can only apply cache when match on all search parameters.
							item = i
							Exit For
						End If
					ElseIf (If(i.CalendarYear, Nothing) Is Nothing OrElse GeneralHelpers.ExactMatch(i.CalendarYear, CalendarYear)) AndAlso
						 (If(i.CurrencyID, Nothing) Is Nothing OrElse GeneralHelpers.ExactMatch(i.CurrencyID, CurrencyID)) Then
						'check remaining search parameters.
						If GeneralHelpers.ExactMatch(i.LastUpdatedDateFrom, LastUpdatedDateFrom) AndAlso
						GeneralHelpers.ExactMatch(i.FilterExchangeRateSourceID, FilterExchangeRateSourceID) Then
							item = i
							Exit For
						End If
					End If
				Next

				' Cached entries are added only after MasterData is set, so Nothing here means no
				' cache hit.
				If item.MasterData Is Nothing Then
					'item not found in cache so need to go to database.
					item.CacheItemID = Date.Now.Ticks
					' Timeout, expiry and row limit come from per-procedure settings, so each new
					' entry reflects the current configuration.
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRate)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRate)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRate)

					Dim conn As New DAL.Framework.Connection
					Dim cmd As Microsoft.Data.SqlClient.SqlCommand
					Dim sqlDAPT As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim sqlDTbl As New DataTable

					Dim profileID As Long = Date.Now.Ticks

					item.Parameters = item.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open is turned into an exception so that it reaches the generic
						' Catch and is recorded through Finalise.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New Microsoft.Data.SqlClient.SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = item.QueryTimeout,
							.CommandText = item.ProcName
						}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)

						sqlDAPT.SelectCommand = cmd

						' BeginLoadData suspends constraint checks and index maintenance while
						' Fill adds rows; EndLoadData restores them.
						sqlDTbl.BeginLoadData()
						sqlDAPT.Fill(sqlDTbl)
						sqlDTbl.EndLoadData()

						Dim rowsFound As Integer = sqlDTbl.Rows.Count

						' For example, with MaxRows 1000 and 1500 rows returned, the first 1000
						' rows are kept and the entry is flagged so it is reused only for
						' identical parameters.
						If rowsFound > item.MaxRows Then
							item.IsMaxRows = True
							sqlDTbl = (From r In sqlDTbl.AsEnumerable
									   Take item.MaxRows).CopyToDataTable
						End If
						item.MasterData = sqlDTbl
						' Reached only when the fill succeeded, so failed reads never enter the
						' cache.
						CacheItemList.Add(item)

						' The Catch blocks pass the exception in a different argument position
						' depending on whether it is a SqlException or another exception type.
						item.Finalise(paramString, profileID, Nothing, Nothing, Nothing, False)
					Catch sex As Microsoft.Data.SqlClient.SqlException
						item.Finalise(paramString, profileID, Nothing, Nothing, sex, False)
					Catch ex As Exception
						item.Finalise(paramString, profileID, Nothing, ex, Nothing, False)
					Finally
						' Runs on success and failure alike, so the connection and adapter are
						' released even when Fill throws.
						If conn IsNot Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						sqlDAPT.Dispose()
					End Try

					' A failed read returns the unfiltered item so the caller can inspect its
					' outcome.
					If Not item.Success Then
						Return item
					End If
				End If

				' Runs for cache hits as well as fresh reads, so the handler fires each time a
				' truncated result is returned.
				If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

				' The caller gets the ApplyLinq result, not the cache entry itself.
				Return item.ApplyLinq(CalendarYear, CurrencyID)
			Finally
				' Hides the hourglass on every exit, including cache hits where it was never
				' shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Public Function Save(ByVal CalendarYear As Integer?, ByVal CurrencyID As Integer?, ByVal ExchangeRate As Decimal?, ByVal ExchangeRateID As Integer?, ByVal TreasuryExchangeRate As Decimal?, ByVal ExchangeRateSourceID As Integer?, ByVal TreasuryExchangeRateSourceID As Integer?) As DAL.Framework.ProcResult
			Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim paramString As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now

			Try
				params.Add(ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear))
				params.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
				params.Add(ParameterHelper.CreateParameter("ExchangeRate", SqlDbType.Decimal, ParameterDirection.Input, ExchangeRate))
				' InputOutput so the procedure can hand back the ID of the row it saved; it is
				' read after execution.
				params.Add(ParameterHelper.CreateParameter("ExchangeRateID", SqlDbType.Int, ParameterDirection.InputOutput, ExchangeRateID))
				params.Add(ParameterHelper.CreateParameter("TreasuryExchangeRate", SqlDbType.Decimal, ParameterDirection.Input, TreasuryExchangeRate))
				params.Add(ParameterHelper.CreateParameter("ExchangeRateSourceID", SqlDbType.Int, ParameterDirection.Input, ExchangeRateSourceID))
				params.Add(ParameterHelper.CreateParameter("TreasuryExchangeRateSourceID", SqlDbType.Int, ParameterDirection.Input, TreasuryExchangeRateSourceID))

				Dim item As New DAL.Framework.ProcResult With {
					.ProcName = "usp_SaveExchangeRate",
					.RootName = "ExchangeRate",
					.Parameters = params,
					.ProcType = DAL.Constants.Enums.ProcType.SAVE
				}

				' Shown inside the outer Try so the Finally at the end always hides it.
				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New DAL.Framework.Connection
				Dim cmd As Microsoft.Data.SqlClient.SqlCommand
				Dim profileID As Long = Date.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New Microsoft.Data.SqlClient.SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveExchangeRate),
						.CommandText = item.ProcName
					}
					cmd.Parameters.AddRange(params.ToArray)

					cmd.ExecuteNonQuery()

					' A DBNull ID is treated as a failed save and is routed to the generic Catch.
					If cmd.Parameters("@ExchangeRateID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for ExchangeRateID")
					Else
						item.ReturnValue = cmd.Parameters("@ExchangeRateID").Value
					End If

					'no need to refresh Web DB cache as not applicable
					If Not RENNONOR.IsWeb Then
						' Skipped when RENNONOR.IsWeb is set.
						RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveExchangeRate)
					End If

					item.Finalise(paramString, profileID, Nothing, Nothing, Nothing, False)
				Catch sex As Microsoft.Data.SqlClient.SqlException
					item.Finalise(paramString, profileID, Nothing, Nothing, sex, False)
				Catch ex As Exception
					item.Finalise(paramString, profileID, Nothing, ex, Nothing, False)
				Finally
					' In Finally, so related cache entries are expired even when the save fails.
					CacheExpiry.ExpireSaveRelatedCache()

					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try

				' Returned on success and failure alike; the caller must check the result's
				' outcome.
				Return item
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		Public Function Delete(ByVal ExchangeRateID As Integer?) As DAL.Framework.ProcResult
			Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim paramString As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now

			Try
				params.Add(ParameterHelper.CreateParameter("ExchangeRateID", SqlDbType.Int, ParameterDirection.Input, ExchangeRateID))

				Dim item As New DAL.Framework.ProcResult With {
					.ProcName = "usp_DeleteExchangeRate",
					.RootName = "ExchangeRate",
					.Parameters = params,
					.ProcType = DAL.Constants.Enums.ProcType.DELETE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New DAL.Framework.Connection
				Dim cmd As Microsoft.Data.SqlClient.SqlCommand
				Dim profileID As Long = Date.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New Microsoft.Data.SqlClient.SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteExchangeRate),
						.CommandText = item.ProcName
					}
					cmd.Parameters.AddRange(params.ToArray)

					cmd.ExecuteNonQuery()

					'no need to refresh Web DB cache as not applicable
					If Not RENNONOR.IsWeb Then
						RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteExchangeRate)
					End If

					item.Finalise(paramString, profileID, Nothing, Nothing, Nothing, False)
				Catch sex As Microsoft.Data.SqlClient.SqlException
					item.Finalise(paramString, profileID, Nothing, Nothing, sex, False)
				Catch ex As Exception
					item.Finalise(paramString, profileID, Nothing, ex, Nothing, False)
				Finally
					' Expires related caches whether or not the delete succeeded.
					CacheExpiry.ExpireDeleteRelatedCache()

					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try

				Return item
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

End Namespace
