' Reads, saves and deletes team leave blackout records through stored procedures, and keeps read
' results in an in-memory cache. Get drops expired cache items, then looks for a cached item whose
' filters fit the request. On a miss it loads from the database, cuts the rows to the configured
' limit and stores the result. Save and Delete run their procedures and then, whatever the
' outcome, clear related caches held by the shared DataLayer through CacheExpiry. Every method
' updates LastActivityDateTime and brackets its work with the hourglass callbacks.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TeamLeaveBlackout
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Thread-safe store of loaded results. Get removes expired items lazily, and CacheExpiry
	''' clears the list from outside.
	''' </summary>
	Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TeamLeaveBlackout"

	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ByVal TeamLeaveBlackoutID As Integer? = Nothing,
					   Optional ByVal FilterFromDate As Date? = Nothing,
					   Optional ByVal FilterLeaveYear As Integer? = Nothing,
					   Optional ByVal FilterToDate As Date? = Nothing) As CacheItem

		' Starts as a fresh item that carries the request's filters. A cache hit replaces it;
		' otherwise this object is filled from the database and added to the cache.
		Dim returnVal As New CacheItem(TeamLeaveBlackoutID, FilterFromDate, FilterLeaveYear, FilterToDate) With {
			.ProcName = "usp_GetTeamLeaveBlackout",
			.RootName = "TeamLeaveBlackout",
			.RootDisplayName = "TeamLeaveBlackout"
		}

		Dim ErrDetail As String = Nothing
		Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try
			'Expire the old cache item
			For n = 1 To CacheItemList.Count
				' The For bound is read once, so each item is taken exactly once and re-added at
				' the back only if it has not expired. Example: with three items of which one has
				' expired, two remain.
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			'Select a current cache item (if it exists)
			For Each item In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)

				'If we are searching for filtered data
				If item.IsMaxRows Then
					' Items are scanned newest expiry first. A truncated item is reused only when
					' the ID and all three filters each pass Helpers.ExactMatch, because it lacks
					' rows that a broader request would need.
					If Not Helpers.ExactMatch(item.TeamLeaveBlackoutID, TeamLeaveBlackoutID) OrElse
						Not Helpers.ExactMatch(item.FilterFromDate, FilterFromDate) OrElse
						Not Helpers.ExactMatch(item.FilterLeaveYear, FilterLeaveYear) OrElse
						Not Helpers.ExactMatch(item.FilterToDate, FilterToDate) Then
							'Go to the next cache item and keep searching
							Continue For
						Else
							returnVal = item
							Exit For
						End If
					End If

					'If we are searching for all data
					If item.TeamLeaveBlackoutID.HasValue AndAlso
						Not Helpers.ExactMatch(item.TeamLeaveBlackoutID, TeamLeaveBlackoutID) Then
							'Go to the next cache item and keep searching
							Continue For
					End If

					' An untruncated item cached without an ID can answer a request for any ID,
					' while one cached for a specific ID answers only that ID. The date and year
					' filters must still match.
					If Helpers.ExactMatch(item.FilterFromDate, FilterFromDate) AndAlso
						Helpers.ExactMatch(item.FilterLeaveYear, FilterLeaveYear) AndAlso
						Helpers.ExactMatch(item.FilterToDate, FilterToDate) Then
							returnVal = item
							Exit For
					End If
			Next

			' No cached item matched, so the settings for this procedure are read and the data is
			' loaded.
			If returnVal.MasterData Is Nothing Then
				'If there is no cached record
				returnVal.CacheItemID = Date.Now.Ticks
				returnVal.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamLeaveBlackout)
				returnVal.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamLeaveBlackout)
				returnVal.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamLeaveBlackout)

				Dim Conn As New Connection
				Dim Proc As SqlCommand
				Dim Adapter As New SqlDataAdapter
				Dim DT As New Data.DataTable
				Dim ProcessKey As Long = Date.Now.Ticks
				returnVal.Parameters = returnVal.SQLParameters
				Try
					Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

					If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)

					Proc = New SqlCommand With {
						.Connection = Conn.Conn,
						.CommandType = Data.CommandType.StoredProcedure,
						.CommandTimeout = returnVal.QueryTimeout,
						.CommandText = returnVal.ProcName
					}

					Proc.Parameters.AddRange(returnVal.SQLParameters.ToArray)
					Adapter.SelectCommand = Proc

					' Load mode suspends notifications and constraint checks while the adapter
					' fills the table.
					DT.BeginLoadData()
					Adapter.Fill(DT)
					DT.EndLoadData()

					Dim RowCount As Integer = DT.Rows.Count
					' Example: with MaxRows 500 and 650 rows returned, IsMaxRows is set and the
					' first 500 rows are kept. If MaxRows is Nothing, the comparison gives
					' Nothing, which If treats as False, so no rows are cut.
					If RowCount > returnVal.MaxRows Then
						returnVal.IsMaxRows = True
						DT = DT.AsEnumerable.Take(returnVal.MaxRows.Value).CopyToDataTable
					End If
					returnVal.MasterData = DT
					' Cached before Finalise. Any exception thrown earlier skips this step, so a
					' failed load is never cached.
					CacheItemList.Add(returnVal)

					returnVal.Finalise(ErrDetail, ProcessKey)

				Catch sqlEx As SqlException
					returnVal.Finalise(ErrDetail, ProcessKey, sqlException:=sqlEx)
				Catch ex As Exception
					returnVal.Finalise(ErrDetail, ProcessKey, caughtException:=ex)
				Finally
					If Conn IsNot Nothing Then Conn.CloseConn()
					Conn.Dispose()
					Adapter.Dispose()
				End Try

				' A failed load returns at once, skipping the max-rows callback and ApplyLinq.
				If returnVal.Success = False Then Return returnVal
			End If

			If returnVal.IsMaxRows Then
				' Runs for cache hits as well as fresh loads, so the caller is told about
				' truncated data either way.
				Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(returnVal)
			End If

			' Cache hits and fresh loads both end here, with the requested ID passed to ApplyLinq.
			Return returnVal.ApplyLinq(TeamLeaveBlackoutID)

		Finally
			' Runs on every path, including cache hits, where the show callback was never invoked.
			Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Public Function Save(ByVal FromDate As Date?, ByVal TeamLeaveBlackoutID As Integer?, ByVal ToDate As Date?) As ProcResult
		Dim returnVal As ProcResult
		Dim SQLParameters As New List(Of SqlParameter)
		Dim ErrDetail As String = Nothing

		Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try
			SQLParameters.Add(Helpers.CreateParameter("FromDate", Data.SqlDbType.Date, Data.ParameterDirection.Input, FromDate))
			' InputOutput, so the procedure can send back the ID of the saved record, which
			' becomes the ReturnValue.
			SQLParameters.Add(Helpers.CreateParameter("TeamLeaveBlackoutID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, TeamLeaveBlackoutID))
			SQLParameters.Add(Helpers.CreateParameter("ToDate", Data.SqlDbType.[Date], Data.ParameterDirection.Input, ToDate))

			returnVal = New ProcResult With {
				.ProcName = "usp_SaveTeamLeaveBlackout",
				.RootName = "TeamLeaveBlackout",
				.Parameters = SQLParameters,
				.ProcType = Constants.Enums.ProcType.SAVE
			}

			Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim Conn As New Connection
			Dim Proc As SqlCommand
			Dim ProcessKey As Long = Date.Now.Ticks
			Try
				If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)

				Proc = New SqlCommand With {
						.Connection = Conn.Conn,
						.CommandType = Data.CommandType.StoredProcedure,
						.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTeamLeaveBlackout),
						.CommandText = returnVal.ProcName
					}

				Proc.Parameters.AddRange(SQLParameters.ToArray)

				Proc.ExecuteNonQuery()

				' A DBNull output is thrown as a general exception, so Finalise records the save
				' as failed.
				If Proc.Parameters("@TeamLeaveBlackoutID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for TeamLeaveBlackoutID")
				Else
					returnVal.ReturnValue = DirectCast(Proc.Parameters("@TeamLeaveBlackoutID").Value, Integer?)
				End If

				returnVal.Finalise(ErrDetail, ProcessKey)

			Catch sqlEx As SqlException
				returnVal.Finalise(ErrDetail, ProcessKey, sqlException:=sqlEx)
			Catch ex As Exception
				returnVal.Finalise(ErrDetail, ProcessKey, caughtException:=ex)
			Finally
				' Related caches are cleared even when the save fails, so no read relies on data
				' that may be stale.
				CacheExpiry.ExpireSaveRelatedCache()
				If Conn IsNot Nothing Then Conn.CloseConn()
				Conn.Dispose()
			End Try

		Finally
			Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

		Return returnVal
	End Function

	Public Function Delete(ByVal TeamLeaveBlackoutID As Integer?) As ProcResult
		Dim returnVal As ProcResult
		Dim SQLParameters As New List(Of SqlParameter)
		Dim ErrDetail As String = Nothing

		Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try
			SQLParameters.Add(Helpers.CreateParameter("TeamLeaveBlackoutID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TeamLeaveBlackoutID))

			returnVal = New ProcResult With {
				.ProcName = "usp_DeleteTeamLeaveBlackout",
				.RootName = "TeamLeaveBlackout",
				.Parameters = SQLParameters,
				.ProcType = Constants.Enums.ProcType.DELETE
			}

			Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim Conn As New Connection
			Dim Proc As SqlCommand
			Dim ProcessKey As Long = Date.Now.Ticks
			Try
				If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)

				Proc = New SqlCommand With {
						.Connection = Conn.Conn,
						.CommandType = Data.CommandType.StoredProcedure,
						.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTeamLeaveBlackout),
						.CommandText = returnVal.ProcName
					}

				Proc.Parameters.AddRange(SQLParameters.ToArray)

				Proc.ExecuteNonQuery()

				returnVal.Finalise(ErrDetail, ProcessKey)

			Catch sqlEx As SqlException
				returnVal.Finalise(ErrDetail, ProcessKey, sqlException:=sqlEx)
			Catch ex As Exception
				returnVal.Finalise(ErrDetail, ProcessKey, caughtException:=ex)
			Finally
				' Delete clears a smaller set of caches than Save.
				CacheExpiry.ExpireDeleteRelatedCache()
				If Conn IsNot Nothing Then Conn.CloseConn()
				Conn.Dispose()
			End Try

		Finally
			Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

		Return returnVal
	End Function

End Class
End Namespace
