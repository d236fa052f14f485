' Reads and writes user team-role rows through three stored procedures, and keeps read results in
' an in-memory cache of CacheItem objects. Get first drops expired entries and reuses the cached
' item with the latest expiry whose DBUserID matches. Otherwise it fills a DataTable, caps it at a
' configured row limit and caches it. Save and Delete run their procedures, then empty this cache
' and related ones through CacheExpiry whatever the outcome. Each public call stamps the activity
' time, wraps database work in the show and hide hourglass callbacks, and reports database errors
' through Finalise rather than throwing.
Option Explicit On
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants

Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace DAL.Silos.DBUserTeamRole

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Get is the only method here that changes this list. It re-adds live items while pruning
		''' and adds each freshly filled item.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "DBUserTeamRole"

		''' <summary>
		''' True only when exactly one cached item has this id, so zero matches and duplicate
		''' matches both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Dim cnt = (From item In CacheItemList Where item.CacheItemID = id).Count
				Return cnt = 1
			End Get
		End Property
		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		''' <summary>
		''' On a cache hit the stored item comes back unchanged. Otherwise a new item is queried,
		''' and a failed query returns with the error state Finalise set instead of throwing.
		''' </summary>
		Public Function [Get](Optional ByVal DBUserID As System.Nullable(Of Integer) = Nothing) As CacheItem

			Dim result As New CacheItem(DBUserID)

			result.ProcName = "usp_GetDBUserTeamRole"
			result.RootName = "DBUserTeamRole"
			result.RootDisplayName = "DBUserTeamRole"

			Dim error_msg As String = Nothing

			'ActivityPollingService Info:
			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				' Count is read once, so each item present at the start is taken and re-added at
				' most once, and only if it has not expired. If TryTake finds nothing, for example
				' because another thread emptied the list, nothing is re-added.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Sorting by descending expiry puts the entry that expires last first, so when
				' several items match one DBUserID the latest one wins.
				For Each item In (From itm In CacheItemList Where itm.ExpiryDateTime > Date.Now Order By itm.ExpiryDateTime Descending)

					If item.IsMaxRows Then
						If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
							result = item
							Exit For
						End If
						Continue For
					End If

					If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
						result = item
						Exit For
					End If

				Next

				' With no cached match, result is still the new item built above and has no data,
				' so the database is queried.
				If result.MasterData Is Nothing Then

					' The current tick count becomes the id that CacheExists looks up.
					result.CacheItemID = Date.Now.Ticks
					result.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetDBUserTeamRole)
					result.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetDBUserTeamRole)
					result.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetDBUserTeamRole)

					Dim db As New Connection
					Dim cmd As SqlCommand = Nothing
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim startTicks As Long = Date.Now.Ticks

					' SQLParameters builds new SqlParameter objects on every read, so the list
					' kept on result and the one added to the command are separate sets. A
					' SqlParameter can belong to only one command's collection.
					result.Parameters = result.SQLParameters

					Try

						TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

						cmd = New SqlCommand With {.Connection = db.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
						cmd.Parameters.AddRange(result.SQLParameters.ToArray)

						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						Dim RowCount As Integer = dt.Rows.Count
						' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set
						' and only the first 500 rows are kept.
						If RowCount > result.MaxRows Then
							result.IsMaxRows = True
							dt = (From fields In dt.AsEnumerable Take result.MaxRows).CopyToDataTable
						End If

						result.MasterData = dt
						' Only a successful fill reaches this line, so a failed query is never
						' cached.
						CacheItemList.Add(result)

						result.Finalise(error_msg, startTicks)

					Catch sqlEx As SqlException
						result.Finalise(error_msg, startTicks, Nothing, Nothing, sqlEx)
					Catch ex As System.Exception
						result.Finalise(error_msg, startTicks, Nothing, ex)
					Finally
						If db IsNot Nothing Then
							db.CloseConn()
						End If
						db.Dispose()
						da.Dispose()
					End Try

					' A failed query returns before the max-rows handler runs. The outer Finally
					' still hides the hourglass.
					If Not result.Success Then
						Return result
					End If

				End If

				' This also fires for truncated items served from the cache, so every capped
				' result reaches the handler.
				If result.IsMaxRows Then
					TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
				End If

				Return result

			Finally
				TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function
		''' <summary>
		''' DBUserTeamRoleID is sent as InputOutput, and the value the procedure leaves in it is
		''' read back into ReturnValue.
		''' </summary>
		Public Function Save(ByVal DBUserID As System.Nullable(Of Integer), ByVal DBUserTeamRoleID As System.Nullable(Of Integer), ByVal MaxProjectComplexityID As System.Nullable(Of Integer), ByVal TeamRoleID As System.Nullable(Of Integer), ByVal TargetWorkloadPercent As System.Nullable(Of Decimal), ByVal TaxAuthorityID As System.Nullable(Of Integer)) As ProcResult

			'NOTE: If the calling proc needs the Inserted DBUserTeamRoleID, always look for DBUserTeamRoleID in ProcResult.ReturnValue.

			Dim parameters As New List(Of SqlParameter)

			Dim error_msg As String = Nothing

			'ActivityPollingService Info:
			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
				parameters.Add(ParameterHelper.CreateParameter("DBUserTeamRoleID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserTeamRoleID))
				parameters.Add(ParameterHelper.CreateParameter("MaxProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, MaxProjectComplexityID))
				parameters.Add(ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID))
				parameters.Add(ParameterHelper.CreateParameter("TargetWorkloadPercent", SqlDbType.Decimal, ParameterDirection.Input, TargetWorkloadPercent))
				parameters.Add(ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID))

				Dim result As New ProcResult With {.ProcName = "usp_SaveDBUserTeamRole", .RootName = "DBUserTeamRole", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

				TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim db As New Connection
				Dim cmd As SqlCommand = Nothing
				Dim startTicks As Long = Date.Now.Ticks

				Try

					If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

					cmd = New SqlCommand With {.Connection = db.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveDBUserTeamRole), .CommandText = result.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					' A DBNull output is turned into an exception that the catch below handles, so
					' the result is finalised as failed even though the procedure ran.
					If cmd.Parameters("@DBUserTeamRoleID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for DBUserTeamRoleID")
					End If
					result.ReturnValue = DirectCast(cmd.Parameters("@DBUserTeamRoleID").Value, Integer?)

					result.Finalise(error_msg, startTicks)

				Catch sqlEx As SqlException
					result.Finalise(error_msg, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As System.Exception
					result.Finalise(error_msg, startTicks, Nothing, ex)
				Finally
					' This runs whether or not the save succeeded, so related cached reads are
					' dropped even after a failure.
					CacheExpiry.ExpireSaveRelatedCache()
					If db IsNot Nothing Then
						db.CloseConn()
					End If
					db.Dispose()
				End Try

				Return result

			Finally
				TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function
		''' <summary>
		''' Delete follows the same steps as Save but has no output parameter to read back.
		''' </summary>
		Public Function Delete(ByVal DBUserTeamRoleID As System.Nullable(Of Integer)) As ProcResult

			Dim parameters As New List(Of SqlParameter)

			Dim error_msg As String = Nothing

			'ActivityPollingService Info:
			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				parameters.Add(ParameterHelper.CreateParameter("DBUserTeamRoleID", SqlDbType.Int, ParameterDirection.Input, DBUserTeamRoleID))

				Dim result As New ProcResult With {.ProcName = "usp_DeleteDBUserTeamRole", .RootName = "DBUserTeamRole", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}

				TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim db As New Connection
				Dim startTicks As Long = Date.Now.Ticks

				Try

					If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

					Dim cmd As SqlCommand = New SqlCommand With {.Connection = db.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteDBUserTeamRole), .CommandText = result.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					result.Finalise(error_msg, startTicks)

				Catch sqlEx As SqlException
					result.Finalise(error_msg, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As System.Exception
					result.Finalise(error_msg, startTicks, Nothing, ex)
				Finally
					' Related caches are expired here even when the delete failed.
					CacheExpiry.ExpireDeleteRelatedCache()
					If db IsNot Nothing Then
						db.CloseConn()
					End If
					db.Dispose()
				End Try

				Return result

			Finally
				TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function
	End Class
End Namespace
